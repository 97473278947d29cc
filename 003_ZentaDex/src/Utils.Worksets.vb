' Collects shared helpers for a Revit add-in: it finds view templates and labels views, measures
' curtain wall mullion thickness, and reads worksets' names, owners and editability. It also
' matches link instances to their external file paths, enlarges bounding boxes, hides scope and
' section boxes in a view, and steps label strings to the next number or letter. Several methods
' take an optional Document and fall back to MYactiveDoc.doc when none is passed, so they act on
' the active model by default. The workset lookups catch failures and hand back a fixed fallback
' value instead of raising. Only getviewTemplate calls the private getViewFamily; the other
' methods stand alone.
Imports System.Runtime.InteropServices
Imports System.Windows
Imports System.Linq

Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Analysis
Imports Autodesk.Revit.DB.ExtensibleStorage
Imports Autodesk.Revit.DB.Mechanical
Imports Autodesk.Revit.DB.Visual
Imports Autodesk.Revit.UI

Imports Microsoft
Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.FileIO

Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Spreadsheet

Partial Public Class Utils

    ''' <summary>
    ''' Returns a view template whose name equals templateName exactly, including case, optionally
    ''' limited to one ViewFamily; ViewFamily.Invalid means no family filter.
    ''' </summary>
    Public Shared Function getviewTemplate(ByVal templateName As String, Optional ByVal doc As Document = Nothing, Optional vft As ViewFamily = ViewFamily.Invalid,
                                           Optional ByVal returnFirst As Boolean = True) As View
        If doc Is Nothing Then doc = MYactiveDoc.doc
        Dim viewList As Autodesk.Revit.DB.FilteredElementCollector = New Autodesk.Revit.DB.FilteredElementCollector(doc)
        viewList.OfClass(GetType(View))
        Dim namedviews As IEnumerable(Of View)
        If vft = ViewFamily.Invalid Then
            ' The query is lazy, so Count and First below each run it again over the collector.
            namedviews = From elem In viewList Let vftype As View = TryCast(elem, View) Where vftype.IsTemplate And vftype.Name.Equals(templateName) Select vftype
        Else
            ' The family is found through the view's type element, so each candidate costs an
            ' extra GetElement call.
            namedviews = From elem In viewList Let vftype As View = TryCast(elem, View) Where getViewFamily(vftype) = vft Where vftype.IsTemplate And vftype.Name.Equals(templateName) Select vftype
        End If
        If namedviews.Count > 0 Then
            Return namedviews.First
        Else
            ' Fallback when no name matches: with no family filter this returns the first template
            ' of any kind; with a filter, the first template of that family.
            ' returnFirst is not read.
            If viewList.Count > 0 Then
                If vft = ViewFamily.Invalid Then
                    ' Cast(Of View) holds because the collector was limited to the View class
                    ' above.
                    Return viewList.Cast(Of View).FirstOrDefault(Function(tv) tv.IsTemplate)
                Else
                    For Each v As View In viewList
                        If getViewFamily(v) = vft And v.IsTemplate = True Then Return v
                    Next
                End If
            End If
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Reads the ViewFamily from the view's type element, and gives ViewFamily.Invalid when that
    ''' type is not a ViewFamilyType.
    ''' </summary>
    Private Shared Function getViewFamily(ByVal v As View) As ViewFamily
        Dim fam As ViewFamilyType = TryCast(v.Document.GetElement(v.GetTypeId), ViewFamilyType)
        If fam Is Nothing Then Return ViewFamily.Invalid
        Return fam.ViewFamily
    End Function
    ''' <summary>
    ''' Builds a display label; a sheet also gets its number, for example "DrawingSheet: A101 -
    ''' Level 1", while other views give "FloorPlan: Level 1".
    ''' </summary>
    Public Shared Function getViewTypeAndName(v As View) As String
        If v.GetType.Equals(GetType(ViewSheet)) Then
            Dim vs As ViewSheet = v
            Return vs.ViewType.ToString & ": " & vs.SheetNumber & " - " & vs.Name
        Else
            Return v.ViewType.ToString & ": " & v.Name
        End If
    End Function
    ''' <summary>
    ''' Gives the largest "Thickness" parameter value among the mullion types on a wall's curtain
    ''' grid; maxThick starts at 0, so a wall with no mullions returns 0.
    ''' </summary>
    Public Shared Function getwallThickness(ByVal eDef As Element) As Double
        Dim Wall As Wall = eDef
        Dim CrWIds As ICollection(Of ElementId)
        Dim maxThick As Double
        ' A wall without a curtain grid makes this throw, and that path returns 0 instead of a
        ' thickness.
        Try
            CrWIds = Wall.CurtainGrid.GetMullionIds
        Catch ex As Exception
            Return 0
        End Try
        For Each wid As ElementId In CrWIds
            Try
                With CType(Wall.Document.GetElement(wid), Autodesk.Revit.DB.Mullion)
                    Dim curTypeW As Element = .MullionType
                    Dim curThickCrW As Double = GetSetParVal(curTypeW, "Thickness")
                    .MullionType = curTypeW
                    If curThickCrW > maxThick Then maxThick = curThickCrW
                End With
            Catch ex As Exception
                ' A single bad mullion is logged and skipped, so the rest still count toward the
                ' maximum.
                writelog(ex.Message & ex.StackTrace)
            End Try
        Next
        Return maxThick
    End Function
    ''' <summary>
    ''' A workset counts as editable when it has no owner or is owned by the current Revit user
    ''' name; a document that is not workshared is always editable.
    ''' </summary>
    Public Shared Function getWSIsEditable(ByVal wsid As WorksetId, Optional ByVal localdoc As Document = Nothing) As Boolean
        If localdoc Is Nothing Then localdoc = MYactiveDoc.doc
        If localdoc.IsWorkshared Then
            Try
                Dim Wor As Workset = localdoc.GetWorksetTable.GetWorkset(wsid)
                If String.IsNullOrWhiteSpace(Wor.Owner) Or Wor.Owner = MYactiveApp.app.Username Then
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception
                ' Failure is reported to the user and treated as not editable.
                MsgBox("Failed to determine worksharing editability.")
                Return False
            End Try
        End If
        Return True
    End Function
    ''' <summary>
    ''' Looks the workset up by name across every workset in the document; if no name matches, the
    ''' loop ends and the function returns Boolean's default, False.
    ''' </summary>
    Public Shared Function getWSIsEditable(ByVal wsName As String, Optional ByVal returnOwner As Boolean = False, Optional ByVal localDoc As Document = Nothing) As Boolean
        If localDoc Is Nothing Then localDoc = MYactiveDoc.doc
        If localDoc.IsWorkshared Then
            Dim collector As New FilteredWorksetCollector(localDoc)
            For Each Workset As Workset In collector
                Try
                    If Workset.Name = wsName Then
                        If String.IsNullOrWhiteSpace(Workset.Owner) Or Workset.Owner = MYactiveApp.app.Username Then
                            Return True
                        Else
                            If returnOwner Then
                                Return Workset.Owner
                            Else
                                Return False
                            End If
                        End If
                    End If
                Catch ex As Exception

                End Try
            Next
        Else
            Return True
        End If
    End Function
    ''' <summary>
    ''' "NA" is returned both for a document that is not workshared and for a failed lookup, so
    ''' callers cannot tell the two apart.
    ''' </summary>
    Public Shared Function getWSNamebyId(ByVal wsid As WorksetId,
                                         Optional ByVal localdoc As Document = Nothing) As String
        If localdoc Is Nothing Then localdoc = MYactiveDoc.doc
        If localdoc.IsWorkshared Then
            Try
                Return localdoc.GetWorksetTable.GetWorkset(wsid).Name
            Catch ex As Exception
                Return "NA"
            End Try
        Else
            Return "NA"
        End If
    End Function
    Public Shared Function getWSbyId(ByVal wsid As WorksetId,
                                         Optional ByVal localdoc As Document = Nothing) As Workset
        If localdoc Is Nothing Then localdoc = MYactiveDoc.doc
        If localdoc.IsWorkshared Then
            Try
                Return localdoc.GetWorksetTable.GetWorkset(wsid)
            Catch ex As Exception
                Return Nothing
            End Try
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' A document that is not workshared gives "", the same value an unowned workset gives, while a
    ''' failed lookup gives "Unknown".
    ''' </summary>
    Public Shared Function getWSOwnerbyId(ByVal wsid As WorksetId, Optional ByVal localdoc As Document = Nothing) As String
        If localdoc Is Nothing Then localdoc = MYactiveDoc.doc
        If localdoc.IsWorkshared Then
            Try
                Return localdoc.GetWorksetTable.GetWorkset(wsid).Owner
            Catch ex As Exception
                Return "Unknown"
            End Try
        Else
            Return ""
        End If
    End Function
    ''' <summary>
    ''' Finds the file path of the linked model an element stands for by comparing the first
    ''' ":"-separated part of its name against each external file reference's file name.
    ''' </summary>
    Public Shared Function getXRefPath(ByVal elin As Autodesk.Revit.DB.Element, Optional ByRef Loaded As String = "") As String
        If elin Is Nothing Then Return Nothing
        Dim listOfRefIs As IList(Of ElementId) = ExternalFileUtils.GetAllExternalFileReferences(elin.Document)
        Dim vals() As String = elin.Name.Split(":")
        ' Names with fewer than three parts take their key from the category name and set Loaded
        ' to "Loaded", or, with no category, from a built-in parameter read by numeric id, with
        ' Loaded set to "Unloaded".
        If UBound(vals) <= 1 Then
            If elin.Category IsNot Nothing Then
                vals(0) = elin.Category.Name
                Loaded = "Loaded"
            Else
                vals(0) = elin.Parameter(-1007700).AsString
                Loaded = "Unloaded"
            End If
        End If
        vals(0) = vals(0).trimEnd

        Dim strandrdS As String = ""
        Try
            For Each id As ElementId In listOfRefIs
                If ExternalFileUtils.IsExternalFileReference(elin.Document, id) Then
                    Dim extFileRef As ExternalFileReference = ExternalFileUtils.GetExternalFileReference(elin.Document, id)
                    Dim path As FilePath = TryCast(extFileRef.GetAbsolutePath(), FilePath)
                    Dim stringPathWS As String = ""
                    If path IsNot Nothing Then
                        stringPathWS = ModelPathUtils.ConvertModelPathToUserVisiblePath(path)
                        vals(0) = vals(0).trimEnd
                        ' Compared without case and after trimming trailing spaces, so "Site.rvt "
                        ' matches a reference whose file part is "site.rvt".
                        If getFileNameOrPath(stringPathWS, False).ToLower = vals(0).ToLower Then
                            Return stringPathWS
                        End If
                    Else
                        ' Server references are only gathered into a "{"-separated log text with
                        ' their central server path and are never returned, so for them the
                        ' function ends with Nothing.
                        Dim spath As ServerPath = TryCast(extFileRef.GetAbsolutePath(), ServerPath)
                        If spath IsNot Nothing Then
                            stringPathWS = ModelPathUtils.ConvertModelPathToUserVisiblePath(spath)
                            strandrdS = strandrdS & elin.Name & "{" & vals(0) & "{" & stringPathWS & "{" & Chr(13) & Chr(10)
                            If spath.CentralServerPath IsNot Nothing Then strandrdS = strandrdS & spath.CentralServerPath & Chr(13) & Chr(10)
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & ex.StackTrace)
            writelog(ex.Message & vbCrLf & ex.StackTrace)
        End Try
        If Not String.IsNullOrWhiteSpace(strandrdS) Then writelog(strandrdS)
        Return Nothing
    End Function
    ''' <summary>
    ''' Returns a new box grown on every side; the Min and Max corners are first moved through
    ''' linkTrans, so the result is in host coordinates when a link transform is given.
    ''' </summary>
    Public Shared Function growBox(ByVal bb As BoundingBoxXYZ, Optional ByVal border As Double = 0.1,
                                   Optional ByVal borderAsPercent As Boolean = True,
                                   Optional ByVal native As Boolean = True, Optional ByVal linkTrans As Transform = Nothing) As BoundingBoxXYZ
        If linkTrans Is Nothing Then linkTrans = Transform.Identity
        If bb Is Nothing Then Return Nothing
        Dim curpt1 As XYZ = linkTrans.OfPoint(bb.Min)
        Dim curpt2 As XYZ = linkTrans.OfPoint(bb.Max)
        Dim ppt1x As Double = curpt1.X
        Dim ppt1y As Double = curpt1.Y
        Dim ppt1z As Double = curpt1.Z
        Dim ppt2x As Double = curpt2.X
        Dim ppt2y As Double = curpt2.Y
        Dim ppt2z As Double = curpt2.Z

        Dim borderx As Double
        Dim bordery As Double
        Dim borderz As Double
        ' As a percent the border scales with each axis length: X from 0 to 10 with border 0.1
        ' gives 1, so X runs from -1 to 11.
        If borderAsPercent = True Then
            borderx = (ppt2x - ppt1x) * border
            bordery = (ppt2y - ppt1y) * border
            borderz = (ppt2z - ppt1z) * border
        Else
            Dim borderN = border
            If native = False Then borderN = unitsProjtoNative(border.ToString)
            ' A fixed border smaller than one unit but not zero is snapped to 1 or -1 by its sign,
            ' so 0.25 becomes 1 and -0.5 becomes -1.
            If System.Math.Abs(borderN) < 1 And Not borderN.nearlyequals(0, 0.00000001) Then
                borderN = borderN / System.Math.Abs(borderN)
            End If
            borderx = borderN
            bordery = borderN
            borderz = borderN
        End If
        ppt1x = ppt1x - borderx
        ppt2x = ppt2x + borderx
        ppt1y = ppt1y - bordery
        ppt2y = ppt2y + bordery
        ppt1z = ppt1z - borderz
        ppt2z = ppt2z + borderz
        curpt1 = New XYZ(ppt1x, ppt1y, ppt1z)
        curpt2 = New XYZ(ppt2x, ppt2y, ppt2z)
        growBox = New BoundingBoxXYZ With {.Min = curpt1, .Max = curpt2}
    End Function
    ''' <summary>
    ''' Grows the given corners in place through ByRef instead of returning a box; in percent mode
    ''' each axis border is capped at maxBorder, so a 200-unit axis at 0.1 grows by 10, not 20.
    ''' </summary>
    Public Shared Function growBox(ByRef exiMin As XYZ, ByRef exiMax As XYZ, Optional ByVal border As Double = 0.1,
                                   Optional ByVal borderAsPercent As Boolean = True,
                                   Optional ByVal native As Boolean = True, Optional ByVal maxBorder As Double = 10,
                                   Optional ByVal minBorder As Double = 1)
        Dim ppt1x As Double = exiMin.X
        Dim ppt1y As Double = exiMin.Y
        Dim ppt1z As Double = exiMin.Z
        Dim ppt2x As Double = exiMax.X
        Dim ppt2y As Double = exiMax.Y
        Dim ppt2z As Double = exiMax.Z

        Dim borderx As Double
        Dim bordery As Double
        Dim borderz As Double

        If borderAsPercent = True Then
            borderx = (ppt2x - ppt1x) * border
            bordery = (ppt2y - ppt1y) * border
            borderz = (ppt2z - ppt1z) * border
            borderx = System.Math.Min(borderx, maxBorder)
            bordery = System.Math.Min(bordery, maxBorder)
            borderz = System.Math.Min(borderz, maxBorder)
        Else
            Dim borderN = border
            If native = False Then borderN = unitsProjtoNative(border.ToString)
            ' Same snapping as the other overload: a non-zero border under one unit becomes 1 or
            ' -1.
            If System.Math.Abs(borderN) < 1 And Not borderN.nearlyequals(0, 0.00000001) Then
                borderN = borderN / System.Math.Abs(borderN)
            End If
            borderx = borderN
            bordery = borderN
            borderz = borderN
        End If

        ppt1x = ppt1x - borderx
        ppt2x = ppt2x + borderx
        ppt1y = ppt1y - bordery
        ppt2y = ppt2y + bordery
        ppt1z = ppt1z - borderz
        ppt2z = ppt2z + borderz
        exiMin = New XYZ(ppt1x, ppt1y, ppt1z)
        exiMax = New XYZ(ppt2x, ppt2y, ppt2z)
    End Function
    ''' <summary>
    ''' Hides, one element at a time, each element visible in the view whose category name contains
    ''' "scope"; HideElements changes the model, so a caller needs an open transaction.
    ''' </summary>
    Public Shared Function hideScopeBoxes(v As View) As Boolean
        Dim catfilt As New ElementCategoryFilter(BuiltInCategory.OST_VolumeOfInterest)
        Dim uidoc As UIDocument = MYactiveUIDoc.uidoc
        Dim filteredelements As Autodesk.Revit.DB.FilteredElementCollector = New Autodesk.Revit.DB.FilteredElementCollector(uidoc.Document, v.Id)
        filteredelements.WherePasses(catfilt)
        Dim elemcol As ICollection(Of Element) = filteredelements.ToElements
        For Each e In elemcol
            If e.Category.Name.ToLower.Contains("scope") Then
                Dim idList As ICollection(Of ElementId) = New List(Of ElementId)
                idList.Add(e.Id)
                v.HideElements(idList)
            End If
        Next
    End Function
    ''' <summary>
    ''' Finds the category by its displayed name "Section Boxes" in the active document's settings,
    ''' so the match depends on that exact text.
    ''' </summary>
    Public Shared Function hideSectionBoxes(v As View) As Boolean
        Dim Settings As Settings = MYactiveDoc.doc.Settings
        For Each Cat As Category In Settings.Categories
            If Cat.AllowsVisibilityControl(v) Then
                If Cat.Name.ToString = "Section Boxes" Then Cat.Visible(v) = False
            End If
        Next
    End Function

    ''' <summary>
    ''' Builds an ElementSet from the ids by looking each one up in the given or active document.
    ''' </summary>
    Public Shared Function IDsetAsElementSet2014(ByVal elID As List(Of ElementId),
                                                 Optional ByVal doc As Document = Nothing) As ElementSet
        If doc Is Nothing Then doc = MYactiveDoc.doc
        Dim elSet As New ElementSet
        For Each id In elID
            elSet.Insert(doc.GetElement(id))
        Next
        Return elSet
    End Function

    ''' <summary>
    ''' Each id is resolved through myGetElement, and its result is added to a list of Material.
    ''' </summary>
    Public Shared Function IDsetAsMaterialSet2014(ByVal elID As List(Of ElementId),
                                                  Optional ByVal doc As Document = Nothing) As List(Of Material)
        If doc Is Nothing Then doc = MYactiveDoc.doc
        Dim elSet As New List(Of Material)
        For Each id In elID
            elSet.Add(myGetElement(id, doc))
        Next
        Return elSet
    End Function
    ''' <summary>
    ''' Steps a label by increment: a numeric string is added to as a number ("5" gives "6"),
    ''' otherwise only the final character changes.
    ''' </summary>
    Public Shared Function incDecNoOrAlpha(ByVal s As String, Optional ByVal increment As Integer = 1) As String

        If IsNumeric(s) Then 'value without alpha
            Return s + increment
        Else
            Dim length = s.Length
            Dim sPre As String = ""
            If length > 1 Then
                sPre = s.Substring(0, length - 1)
            End If
            Dim sAftereOrig = s
            s = s.Substring(length - 1)
            Dim dAscW = AscW(s)
            ' When the last character and its stepped value are both in the same case range it is
            ' replaced in place, for example "B2C" with 1 gives "B2D".
            If (dAscW + increment >= 65 And dAscW + increment <= 90 And (dAscW >= 65 And dAscW <= 90)) Or
                (dAscW + increment >= 97 And dAscW + increment <= 122 And (dAscW >= 97 And dAscW <= 122)) Then
                Return sPre + Chr(dAscW + increment)
            ElseIf dAscW < 65 OrElse dAscW > 90 And dAscW < 97 OrElse dAscW > 122 Then
                Return sAftereOrig + "A"
            ElseIf increment > 0 Then
                ' Stepping past the end doubles the letter after the prefix: "Z" with 1
                ' gives 90-26+1=65, so "AA".
                Dim needed = dAscW - 26 + increment
                Return sPre & Chr(needed) & Chr(needed)
            ElseIf increment < 0 Then
                ' Stepping down before "A" gives 65+26-1=90, so "A" with -1 becomes "ZZ", and the
                ' prefix is not kept on this path.
                Dim needed = dAscW + 26 + increment
                Return Chr(needed) & Chr(needed)
            End If
            Return sAftereOrig
        End If


    End Function

    ''' <summary>
    ''' Adds inc to the first run of digits in number, or the last when lastNum is True; a string
    ''' with no digits gets "1" put at the matching end, so "A" becomes "1A" or "A1".
    ''' </summary>
    Public Shared Function incMixedNoAlpha(ByVal number As String, Optional inc As Integer = 1, Optional ByVal lastNum As Boolean = False, Optional ByRef exinum As String = Nothing) As String
        If lastNum Then
            exinum = findLastNum(number)
        Else
            exinum = findFirstNum(number)
        End If
        If exinum Is Nothing Then
            If lastNum Then
                Return number + "1"
            Else
                Return "1" + number
            End If
        End If
        Dim n As Integer = CInt(Int(exinum))
        n = n + Int(inc)
        ' padNum gets the original digit count, so a found run such as "09" stepped by 1 becomes
        ' 10 and takes the same place in the string.
        Dim padded = padNum(n.ToString, Len(exinum))
        ' Only the occurrence of exinum that was found is changed. exinum also goes back to
        ' the caller by reference.
        Dim pos As Integer = If(lastNum, number.LastIndexOf(exinum), number.IndexOf(exinum))
        Return number.Remove(pos, exinum.Length).Insert(pos, padded)
    End Function
End Class
