' Extension methods used across the add-in for matching view names to rooms, turning wall location
' curves into lines, wrapping and unwrapping quoted text for delimited output, and comparing
' numbers, points, boxes and angles within a tolerance. It also compares material assets and looks
' up fill pattern names. The tolerance checks build on each other: the bounding-box test calls the
' point test, and normaliseRadian, normaliseRadianToPiOn2 and myZExtreme call the Double overload
' of nearlyequals. setToMyActiveDocIfNothing falls back to the active document held by
' MYactiveDoc. The appearance comparisons return a text report that is empty when the assets
' match, while the structural and thermal comparisons return a Boolean.
Imports System.Drawing
Imports System.Windows.Forms
Imports Autodesk.Revit
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.DB.Events
Imports Autodesk.Revit.DB.ExternalService
Imports Autodesk.Revit.DB.Lighting
Imports Autodesk.Revit.DB.Visual
Imports Autodesk.Revit.Exceptions
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Selection
Imports ExtensionMethods

Imports System.Text.encoding
Imports ZentaDex.Utils
Imports ZentaDex.XYZMath
Imports ZentaDex.Forms


Partial Module ExtensionsModule

    ''' <summary>
    ''' Matches a view's name against room data and reports through ByRef arguments: the return is 1
    ''' for a match and 0 otherwise, retRoom receives the matched room where one is identified, and
    ''' nameBuilder receives the view name rewritten as a pattern. Passes run from most to least
    ''' specific and the first success returns, so the pass order decides which room wins when
    ''' several rooms could match.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Function myViewNameUsesRoomData(ByVal v As DB.View, ByVal rms As List(Of Element), ByRef retRoom As Room,
                                           ByRef nameBuilder As String, Optional ByVal includeAllLegends As Boolean = True,
                                           Optional ByVal builders As List(Of String) = Nothing) As Integer

        Dim doc = v.Document

        ' Legends return before any room lookup, so rms may be empty and no rooms are fetched;
        ' retRoom is cleared so that a room passed in by the caller is not reported for a legend.
        If v.ViewType.Equals(ViewType.Legend) AndAlso includeAllLegends Then
            'legend views are not associated with rooms
            nameBuilder = v.Name
            retRoom = Nothing
            Return 1
        End If

        ' A missing or empty list falls back to getrooms on the view's document; because rms is
        ' ByVal, the caller's variable is not replaced.
        If rms Is Nothing OrElse rms.Count = 0 Then
            rms = getrooms(doc)
        End If
        ' When there are still no rooms, both ByRef outputs keep whatever the caller passed in.
        If rms.Count = 0 Then
            Return 0
        End If

        nameBuilder = v.Name

        'if the view has a builder component replace it with the real value
        If builders IsNot Nothing Then
            ' Every element of rms must be a Room, because each loop casts it to Room. A builder
            ' matches only when its generated name is at the very start of the view name (IndexOf
            ' = 0); that prefix is swapped back for the builder text, and retRoom is left
            ' unchanged in this branch.
            For Each rm1 As Room In rms
                For Each bldr As String In builders
                    Dim vnm As String = myValidViewName(generateParameterisedName(rm1, bldr))
                    If v.Name.IndexOf(vnm) = 0 Then
                        nameBuilder = nameBuilder.Replace(vnm, bldr)
                        Return 1
                    End If
                Next
            Next
        End If

        ' Strictest pass: the view name must contain both the room's number and its name, in their
        ' myValidViewName forms, before either is replaced with a token. For example, with rooms
        ' 101 "Kitchen" and 102 "Hall", and assuming myValidViewName leaves these strings as they
        ' are, "101 Kitchen" matches 101 here, whereas "102 Kitchen" matches no room in this pass
        ' and falls through to the number-only pass, which picks 102.
        For Each rm1 As Room In rms
            Dim valnm As String = myValidViewName(rm1.Parameter(BuiltInParameter.ROOM_NAME).AsString)
            If v.Name.Contains(myValidViewName(rm1.Number)) _
                 AndAlso v.Name.Contains(valnm) Then
                retRoom = rm1
                nameBuilder = myReplace(nameBuilder, valnm, "<Name>")
                nameBuilder = myReplace(nameBuilder, rm1.Number, "<Number>")
                Return 1
            End If
        Next

        For Each rm1 As Room In rms
            Dim valnm As String = myValidViewName(rm1.Parameter(BuiltInParameter.ROOM_NAME).AsString)
            If v.Name.Contains(myValidViewName(rm1.Number)) _
                AndAlso v.Name.Contains(valnm) Then
                retRoom = rm1
                nameBuilder = myReplace(nameBuilder, valnm, "<Name>")
                nameBuilder = myReplace(nameBuilder, rm1.Number, "<Number>")
                Return 1
            End If
        Next

        ' Number-only pass, which places only the number token. The first room in list order whose
        ' number appears wins, so a number that is contained in another (1 inside 101) can match
        ' whichever of those rooms comes first.
        For Each rm1 As Room In rms
            If v.Name.Contains(myValidViewName(rm1.Number)) Then
                retRoom = rm1
                nameBuilder = myReplace(nameBuilder, rm1.Number, "<Number>")
                Return 1
            End If
        Next

        ' Restores the plain view name before the last pass builds its pattern.
        nameBuilder = v.Name

        ' The last pass accepts a room whose name or number appears. cnt is reset for each room,
        ' so the method returns on the first room with either match, and both tokens are placed
        ' when both appear.
        For Each rm1 As Room In rms
            Dim cnt As Integer = 0
            Dim valnm As String = myValidViewName(rm1.Parameter(BuiltInParameter.ROOM_NAME).AsString)
            If v.Name.Contains(valnm) Then
                retRoom = rm1
                nameBuilder = myReplace(nameBuilder, valnm, "<Name>")
                cnt += 1
            End If
            If v.Name.Contains(myValidViewName(rm1.Number)) Then
                retRoom = rm1
                nameBuilder = myReplace(nameBuilder, rm1.Number, "<Number>")
                cnt += 1
            End If

            If cnt >= 1 Then
                Return 1
            End If

        Next

        ' No pass matched; nameBuilder holds the view name and retRoom keeps the caller's value.
        Return 0

    End Function

    ''' <summary>
    ''' given a wall, return the Curve geometry of that wall's LocationCurve
    ''' </summary>
    ''' <param name="wall"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <System.Runtime.CompilerServices.Extension()>
    Public Function myWallCurve(ByVal wall As Wall) As Curve

        ' Walls located by something other than a LocationCurve give Nothing instead of throwing.
        Dim lcrv = TryCast(wall.Location, LocationCurve)
        If lcrv Is Nothing Then Return Nothing

        Return lcrv.Curve

    End Function

    ''' <summary>
    ''' the LocationCurve of a straight wall is a line, and can be represented
    ''' as a plane coincident with the LocationCurve or with an offset
    ''' </summary>
    ''' <param name="wall"></param>
    ''' <param name="offset"></param>
    ''' <param name="wallIsCurved">output to see if curved - flag because the wall is still drawn as a line</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <System.Runtime.CompilerServices.Extension()>
    Public Function myWallCurveAsLine(ByVal wall As Wall, Optional ByVal offset As Double = 0, Optional ByRef wallIsCurved As Boolean = False) As Line

        ' Only the two end points of the location curve are used, so for an arc wall the result is
        ' the straight chord between its ends, and wallIsCurved is set to True to flag this.
        Dim lcrv = TryCast(wall.Location, LocationCurve)
        If lcrv Is Nothing Then Return Nothing

        Dim crv = lcrv.Curve
        Dim ln = TryCast(crv, Line)

        'set the wallIsCurved output
        wallIsCurved = ln Is Nothing

        ' With zero offset the chord is returned as is, with its direction reversed when the wall
        ' is flipped.
        If offset = 0 Then

            If Not wall.Flipped Then
                Return Line.CreateBound(crv.GetEndPoint(0), crv.GetEndPoint(1))
            End If
            Return Line.CreateBound(crv.GetEndPoint(1), crv.GetEndPoint(0))
        End If

        ' For a non-flipped wall the line is moved by offset along wall.Orientation: a wall from
        ' (0,0,0) to (10,0,0) with Orientation (0,1,0) and offset 2 gives a line from (0,2,0) to
        ' (10,2,0).
        If Not wall.Flipped Then
            Dim offVec As XYZ = wall.Orientation.Multiply(offset)
            Return Line.CreateBound(crv.GetEndPoint(0).Add(offVec), crv.GetEndPoint(1).Add(offVec))
        End If

        ' Flipped walls reverse the end points and move along the negated Orientation; with the
        ' same numbers but Flipped set, the result runs from (10,-2,0) to (0,-2,0).
        Dim offVecRev As XYZ = wall.Orientation.Multiply(-offset)
        Return Line.CreateBound(crv.GetEndPoint(1).Add(offVecRev), crv.GetEndPoint(0).Add(offVecRev))

    End Function

    ''' <summary>
    ''' Wraps a value in wrapchar for delimited text. Checks run in this order: null or empty is
    ''' returned as is only when doNotWrapNull is set; otherwise blank or whitespace becomes a pair
    ''' of wrap characters; an existing empty pair is kept; and with mustHaveCRorQuote, a value with
    ''' no quote, line feed or comma is left bare.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Function myWrap(ByVal value As String, Optional ByVal wrapchar As String = """",
                           Optional ByVal mustHaveCRorQuote As Boolean = False,
                           Optional ByVal doNotWrapNull As Boolean = False) As String

        If doNotWrapNull AndAlso String.IsNullOrEmpty(value) Then Return value

        If String.IsNullOrWhiteSpace(value) Then Return wrapchar + wrapchar
        If value.Equals(wrapchar + wrapchar) Then Return value

        If mustHaveCRorQuote AndAlso
            (Not value.Contains("""") _
            And Not value.Contains(vbLf) _
            And Not value.Contains(vbCrLf) _
            And Not value.Contains(",")) Then

            Return value
        End If

        ' Wrapping happens when either end lacks wrapchar, and any double quote inside is doubled
        ' first: with the default wrapchar, a"b becomes "a""b". A value that already starts and
        ' ends with wrapchar is returned unchanged, with its inner quotes left as they are.
        If Not value(0).ToString().Equals(wrapchar) Or Not value(value.Length - 1).ToString().Equals(wrapchar) Then
            If value.Contains("""") Then value = value.Replace("""", """""")
            Return wrapchar + value + wrapchar
        End If

        Return value

    End Function

    ''' <summary>
    ''' Strips one leading and one trailing double quote when both are present and the value passes
    ''' myContainsQuotes. Doubled inner quotes are not collapsed, so the wrapped form of a"b comes
    ''' back as a""b.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Function myUndoWrap(value As String) As String


        'exit if not a wrapped string
        If Not myContainsQuotes(value) Then Return value

        If value(0).Equals(""""c) Then
            If myLastChar(value).Equals(""""c) Then
                Return value.Substring(1, value.Length - 2)
            End If
        End If
        Return value

    End Function

    ''' <summary>
    ''' Projects the point onto the Z = 0 plane by building a new XYZ; a null point passes through
    ''' as Nothing.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Function myZeroZ(ByVal pt As XYZ) As XYZ
        If pt Is Nothing Then Return Nothing
        Return New XYZ(pt.X, pt.Y, 0)
    End Function

    ''' <summary>
    ''' Same projection as myZeroZ, taking its point as pt1.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Function myZeroZed(ByVal pt1 As XYZ) As XYZ
        If pt1 Is Nothing Then Return Nothing
        Return New XYZ(pt1.X, pt1.Y, 0)
    End Function

    ''' <summary>
    ''' limit the Z of this point to the range of Z values of the
    ''' points in the line.
    ''' </summary>
    ''' <param name="pt">point to check</param>
    ''' <param name="ptsa">XYZ line listing points</param>
    ''' <returns>the highest Z of ptsa if pt is higher than all ptsa, the lowest Z of ptsa if pt is lower than all ptsa, otherwise the Z of pt</returns>
    ''' <remarks></remarks>
    <Runtime.CompilerServices.Extension()>
    Public Function myZExtreme(ByVal pt As XYZ, ByVal ptsa() As XYZ) As Double

        ' ptsa must hold at least one point, because its first element seeds both bounds.
        Dim maxZ As Double = ptsa(0).Z
        Dim minZ As Double = ptsa(0).Z
        'find the min and max Z values
        For Each pa In ptsa
            maxZ = Math.Max(maxZ, pa.Z)
            minZ = Math.Min(minZ, pa.Z)
        Next
        ' Clamps pt.Z to the Z range of ptsa with a 0.0001 allowance at each end: for ptsa Z
        ' values 0 and 3, a pt.Z of 5 returns 3, 3.00005 is returned as is, and -1 returns 0.
        If pt.Z > maxZ And Not nearlyequals(pt.Z, maxZ, 0.0001) Then Return maxZ
        If pt.Z < minZ And Not nearlyequals(pt.Z, minZ, 0.0001) Then Return minZ

        Return pt.Z
    End Function

    ''' <summary>
    ''' Two boxes match when both their Max corners and their Min corners are within dist, using the
    ''' XYZ overload with Z included.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Function nearlyequals(ByVal bb1 As BoundingBoxXYZ, ByVal bb2 As BoundingBoxXYZ, Optional ByVal dist As Double = 0.001) As Boolean

        If Not nearlyequals(bb1.Max, bb2.Max, dist) Then Return False
        If Not nearlyequals(bb1.Min, bb2.Min, dist) Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Compares points by the distance from XYZMath.FindDistance, which must be strictly below
    ''' dist. distCalc always receives the distance between p1 and p2 as given, even when ignoreZ or
    ''' checkNegated change the test; if either point is Nothing, the function returns False before
    ''' distCalc is set.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Function nearlyequals(ByVal p1 As XYZ, ByVal p2 As XYZ, Optional ByVal dist As Double = 0.001,
                        Optional ByVal ignoreZ As Boolean = False, Optional ByVal checkNegated As Boolean = False,
                        Optional ByRef distCalc As Double = -1) As Boolean

        If p1 Is Nothing Or p2 Is Nothing Then Return False

        distCalc = XYZMath.FindDistance(p1, p2, False)
        If Not checkNegated Then
            If Not ignoreZ Then
                If XYZMath.FindDistance(p1, p2, False) < dist Then Return True
                Return False
            End If
            ' Z is ignored by giving the copy of p2 the Z of p1, so only the X and Y offsets
            ' count.
            Dim pn As New XYZ(p2.X, p2.Y, p1.Z)
            If XYZMath.FindDistance(p1, pn, False) < dist Then Return True
            Return False
        End If

        ' checkNegated also accepts p1 lying near the negation of p2, so two direction vectors
        ' pointing opposite ways count as equal.
        If Not ignoreZ Then

            If XYZMath.FindDistance(p1, p2, False) < dist Then Return True
            If XYZMath.FindDistance(p1, p2.Negate(), False) < dist Then Return True
            Return False

        End If

        Dim pnn As New XYZ(p2.X, p2.Y, p1.Z)

        If XYZMath.FindDistance(p1, pnn, False) < dist Then Return True
        If XYZMath.FindDistance(p1, pnn.Negate(), False) < dist Then Return True
        Return False

    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function nearlyequals(ByVal val1 As Double, ByVal val2 As Double, Optional ByVal accuracy As Double = 0.00000001) As Boolean
        ' The test is inclusive, so values exactly accuracy apart count as equal; with the default
        ' of 1e-8, 1.0 and 1.000000005 match.
        If Math.Abs(val1 - val2) <= accuracy Then Return True
        Return False
    End Function

    ''' <summary>
    ''' return a radian angle between 0 and PI*2
    ''' </summary>
    ''' <param name="rad"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Runtime.CompilerServices.Extension()>
    Public Function normaliseRadian(ByVal rad As Double) As Double

        ' Whole turns are added or removed until the value lies in [0, 2π): -π/2 becomes 3π/2 and
        ' 5π becomes π. Each turn of excess costs one loop pass.
        If rad < 0 Then
            Do While rad < 0
                rad += 2 * Math.PI
            Loop
        ElseIf rad >= 2 * Math.PI Then
            Do While rad >= 2 * Math.PI
                rad -= 2 * Math.PI
            Loop
        End If
        ' A tiny negative input such as -1e-12 lands within 1e-8 of 2π once a turn is added, so it
        ' is snapped to 0 to keep 2π itself out of the range.
        If nearlyequals(rad, Math.PI * 2, 0.00000001) Then rad = 0
        Return rad
    End Function


    ''' <summary>
    ''' force radian into range of PI/2 to minus PI/2
    ''' 25/2/2022
    ''' </summary>
    ''' <param name="rad"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Runtime.CompilerServices.Extension()>
    Public Function normaliseRadianToPiOn2(ByVal rad As Double) As Double

        ' Steps are half turns, so the result lies in [-π/2, π/2) and a direction and its opposite
        ' give the same value: 3π/4 becomes -π/4, and π/2 itself becomes -π/2.
        If rad < -Math.PI / 2 Then
            Do While rad < -Math.PI / 2
                rad += Math.PI
            Loop
        ElseIf rad >= Math.PI / 2 Then
            Do While rad >= Math.PI / 2
                rad -= Math.PI
            Loop
        End If
        ' Values within 1e-8 of zero are set to exactly 0, which removes rounding left by the
        ' repeated π steps.
        If nearlyequals(rad, 0, 0.00000001) Then rad = 0
        Return rad

    End Function

    ''' <summary>
    ''' Prints the point through strXYZ to the debug output, and also to writelog when write is set.
    ''' It returns the same point, so the call can sit inside an expression. A non-blank prefix gets
    ''' a trailing space.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Function printpt(ByVal pt As XYZ, Optional ByVal pre As String = Nothing, Optional ByVal write As Boolean = False) As XYZ
        If Not String.IsNullOrWhiteSpace(pre) Then pre = pre & " "
        Debug.Print(pre & strXYZ(pt, False, ",", False))
        If write Then writelog(pre & strXYZ(pt, False, ",", False), "", False, False, False, False, False, False)
        Return pt
    End Function

    ''' <summary>
    ''' Drops endCnt characters from the end, so "a, b, " becomes "a, b" with the default of 2; str
    ''' must be at least endCnt characters long, or Substring throws.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Function removeEnd(ByVal str As String, Optional ByVal endCnt As Integer = 2) As String
        Return str.Substring(0, str.Length - endCnt)
    End Function

    ''' <summary>
    ''' Adds ang to the angle that XYZMath.vectorToAngle gives for vec, then turns the sum back into
    ''' a vector with angletoVector.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Function rotateVectorByDegrees(ByVal vec As XYZ, Optional ByVal ang As Double = 90) As XYZ

        Return angletoVector(ang + XYZMath.vectorToAngle(vec, False, False, False, Nothing, False), True)

    End Function

    ''' <summary>
    ''' if the value is null, then assign it to the active doc as held in the
    ''' extension module
    ''' the value is still returned as nothing if the active doc is also nothing
    ''' </summary>
    ''' <param name="value"></param>
    ''' <returns>true if doc is not nothing, false otherwise</returns>
    ''' <remarks></remarks>
    <Runtime.CompilerServices.Extension()>
    Public Function setToMyActiveDocIfNothing(ByRef value As Document) As Boolean
        ' Because value is ByRef, the fallback to MYactiveDoc.doc replaces the caller's variable,
        ' so the caller can use it directly once this returns True.
        If value Is Nothing Then value = MYactiveDoc.doc

        If value Is Nothing Then Return False
        Return True

    End Function
    ''' <summary>
    ''' Removes trimVal only when it is the last text in value, and only one occurrence: "a.txt.txt"
    ''' with ".txt" gives "a.txt", while "a.txt.bak" is returned unchanged.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Function trimEnd(ByVal value As String, ByVal trimVal As String) As String

        If String.IsNullOrWhiteSpace(value) Then Return value

        If Not value.Contains(trimVal) Then Return value

        Dim lastpos As Integer = value.LastIndexOf(trimVal)

        If lastpos + trimVal.Length = value.Length Then Return value.Substring(0, lastpos)
        Return value

    End Function

    ''' <summary>
    ''' return the alt string if the incoming string is nothing or empty
    ''' </summary>
    ''' <param name="s"></param>
    ''' <param name="alt"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Runtime.CompilerServices.Extension()>
    Public Function useIfNullorEmpty(ByVal s As String, ByVal alt As String) As String
        ' Whitespace-only strings also count as empty here, so "  " yields alt.
        If String.IsNullOrWhiteSpace(s) Then Return alt
        Return s
    End Function
    ''' <summary>
    ''' Counts the columns whose Visible flag is set; with ignoreZeroWidth, visible columns of width
    ''' 0 are left out of the count.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Function visibleColumns(ByVal cc As DataGridViewColumnCollection, Optional ByVal ignoreZeroWidth As Boolean = False) As Integer
        Dim vcols As Integer

        For Each col As DataGridViewColumn In cc
            If col.Visible Then
                If ignoreZeroWidth AndAlso col.Width = 0 Then Continue For
                vcols += 1
            End If
        Next
        Return vcols
    End Function
    ''' <summary>
    ''' return base line of wall - may not be friendly to curved walls
    ''' </summary>
    ''' <param name="w"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Runtime.CompilerServices.Extension()>
    Public Function wallcurveline(ByVal w As Wall) As Line
        ' A location that is not a LocationCurve makes the inner TryCast return Nothing, so the
        ' .Curve access throws and the empty Catch returns Nothing; a curved wall gives Nothing
        ' through the outer TryCast.
        Try
            Return TryCast(TryCast(w.Location, LocationCurve).Curve, Line)
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' round an XYZ to closest whole value
    ''' if value is < tolerance of whole then make the value whole
    ''' </summary>
    ''' <param name="p"></param>
    ''' <param name="var">tolerance</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Runtime.CompilerServices.Extension()>
    Public Function xyzRounded(ByVal p As XYZ, Optional ByVal var As Double = 0.01) As XYZ

        If p Is Nothing Then Return Nothing

        Dim newp As New XYZ(p.X, p.Y, p.Z)

        ' Each coordinate within var of zero becomes exactly 0. Only 0, 1 and -1 are snap targets,
        ' so any other value is left as it is.
        If Math.Abs(newp.X) < var Then newp = New XYZ(0, newp.Y, newp.Z)
        If Math.Abs(newp.Y) < var Then newp = New XYZ(newp.X, 0, newp.Z)
        If Math.Abs(newp.Z) < var Then newp = New XYZ(newp.X, newp.Y, 0)

        ' Coordinates within var of magnitude 1 snap to 1 or -1 and keep their sign: with the
        ' default of 0.01, (0.005, -0.995, 0.5) becomes (0, -1, 0.5). The zero snap runs first,
        ' and the two ranges cannot overlap while var is at most 0.5.
        If Math.Abs(Math.Abs(newp.X) - 1) < var Then
            If newp.X < 0 Then
                newp = New XYZ(-1, newp.Y, newp.Z)
            Else
                newp = New XYZ(1, newp.Y, newp.Z)
            End If
        End If
        If Math.Abs(Math.Abs(newp.Y) - 1) < var Then
            If newp.Y < 0 Then
                newp = New XYZ(newp.X, -1, newp.Z)
            Else
                newp = New XYZ(newp.X, 1, newp.Z)
            End If
        End If
        If Math.Abs(Math.Abs(newp.Z) - 1) < var Then
            If newp.Z < 0 Then
                newp = New XYZ(newp.X, newp.Y, -1)
            Else
                newp = New XYZ(newp.X, newp.Y, 1)
            End If
        End If

        Return newp

    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function myMatCutBackgroundPatternName(ByVal mat As Material) As String
        ' A null material gives Nothing, while InvalidElementId (no pattern assigned) gives an
        ' empty string, so callers can tell the two cases apart. Otherwise the pattern element is
        ' fetched with myGetElement and its Name is returned.
        If mat Is Nothing Then Return Nothing

        If mat.CutBackgroundPatternId.Equals(ElementId.InvalidElementId) Then Return ""

        Dim el = myGetElement(mat.CutBackgroundPatternId, Nothing)
        If el IsNot Nothing Then Return el.Name

    End Function

    ''' <summary>
    ''' Same lookup as myMatCutBackgroundPatternName, for the surface background pattern.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Function myMatSurfaceBackgroundPatternName(ByVal mat As Material) As String
        If mat Is Nothing Then Return Nothing

        If mat.SurfaceBackgroundPatternId.Equals(ElementId.InvalidElementId) Then Return ""

        Dim el = myGetElement(mat.SurfaceBackgroundPatternId, Nothing)
        If el IsNot Nothing Then Return el.Name

    End Function

    ''' <summary>
    ''' Same lookup as myMatCutBackgroundPatternName, for the cut foreground pattern.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Function myMatCutForegroundPatternName(ByVal mat As Material) As String
        If mat Is Nothing Then Return Nothing

        If mat.CutForegroundPatternId.Equals(ElementId.InvalidElementId) Then Return ""

        Dim el = myGetElement(mat.CutForegroundPatternId, Nothing)
        If el IsNot Nothing Then Return el.Name

    End Function

    ''' <summary>
    ''' Same lookup as myMatCutBackgroundPatternName, for the surface foreground pattern.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Function myMatSurfaceForegroundPatternName(ByVal mat As Material) As String
        If mat Is Nothing Then Return Nothing

        If mat.SurfaceForegroundPatternId.Equals(ElementId.InvalidElementId) Then Return ""

        Dim el = myGetElement(mat.SurfaceForegroundPatternId, Nothing)
        If el IsNot Nothing Then Return el.Name

    End Function

    ''' <summary>
    ''' Builds a text report of the differences between two appearance assets, which is empty when
    ''' nothing differs. Two null assets count as equal; a single null is reported as a difference
    ''' with no details.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Function myAppearanceAssetCompare(mat1 As Visual.Asset, mat2 As Visual.Asset) As String

        If mat1 Is Nothing And mat2 Is Nothing Then Return ""
        If mat1 Is Nothing Then Return "Rendering Appearance of Materials Differs" & vbCrLf
        If mat2 Is Nothing Then Return "Rendering Appearance of Materials Differs" & vbCrLf

        ' Each asset is flattened by Utils.getAssetInfo using "}" and "{" as separators, parsed
        ' back into a two-dimensional array with the same separators, and keyed into a sorted
        ' list, so that compareSortedLists can match parameters by name.
        Dim ar1(,) As String = Utils.stringToArray(Utils.getAssetInfo(mat1, "}", "{", ""), False, "}", "{", -1, -1)
        Dim ar2(,) As String = Utils.stringToArray(Utils.getAssetInfo(mat2, "}", "{", ""), False, "}", "{", -1, -1)

        Dim sl1 As SortedList(Of String, String) = Utils.arraytoSortedList(ar1)
        Dim sl2 As SortedList(Of String, String) = Utils.arraytoSortedList(ar2)

        Dim slout As SortedList(Of String, String) = Utils.compareSortedLists(sl1, sl2, True)

        Dim msg As String = ""
        If slout.Count > 0 Then
            msg &= "Rendering Appearance of Materials Differs" & vbCrLf
            msg &= vbTab & "Asset Names: " & mat1.Name & ", " & mat2.Name & vbCrLf
            ' Writes one line for each entry returned by compareSortedLists, showing any "{" in
            ' its value as ", ".
            For Each kvp In slout
                msg &= (vbTab & "Render Parameter: " & kvp.Key & " - Values: " & kvp.Value.Replace("{", ", ") & vbCrLf)
            Next
        End If
        Return msg

    End Function

    ''' <summary>
    ''' Resolves each material's AppearanceAssetId within that material's own document, so materials
    ''' from two documents can be compared. Differences are reported in the same format as the Asset
    ''' overload.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Function myAppearanceAssetCompare(mat1 As Material, mat2 As Material) As String
        If mat1 Is Nothing And mat2 Is Nothing Then Return ""
        If mat1 Is Nothing Then Return "Rendering Appearance of Materials Differs" & vbCrLf
        If mat2 Is Nothing Then Return "Rendering Appearance of Materials Differs" & vbCrLf

        Dim aset1 = myGetRenderingAsset(mat1.AppearanceAssetId, mat1.Document)
        Dim aset2 = myGetRenderingAsset(mat2.AppearanceAssetId, mat2.Document)

        ' A missing rendering asset on either side gives this separate message instead of a
        ' differences report.
        If aset1 Is Nothing Or aset2 Is Nothing Then Return "Material has no Rendering Appearance Asset" & vbCrLf

        ' The rendering asset is looked up again here and again for the name line below, so each
        ' material's asset is fetched more than once per call.
        Dim ar1(,) As String = Utils.stringToArray(Utils.getAssetInfo(myGetRenderingAsset(mat1.AppearanceAssetId, mat1.Document), "}", "{", ""), False, "}", "{", -1, -1)
        Dim ar2(,) As String = Utils.stringToArray(Utils.getAssetInfo(myGetRenderingAsset(mat2.AppearanceAssetId, mat2.Document), "}", "{", ""), False, "}", "{", -1, -1)

        Dim sl1 As SortedList(Of String, String) = Utils.arraytoSortedList(ar1)
        Dim sl2 As SortedList(Of String, String) = Utils.arraytoSortedList(ar2)

        Dim slout As SortedList(Of String, String) = Utils.compareSortedLists(sl1, sl2, True)

        Dim msg As String = ""
        If slout.Count > 0 Then
            msg &= "Rendering Appearance of Materials Differs" & vbCrLf
            msg &= vbTab & "Asset Names: " & myGetRenderingAsset(mat1.AppearanceAssetId, mat1.Document).Name & ", " & myGetRenderingAsset(mat2.AppearanceAssetId, mat2.Document).Name & vbCrLf
            For Each kvp In slout
                msg &= (vbTab & "Render Parameter: " & kvp.Key & " - Values: " & kvp.Value.Replace("{", ", ") & vbCrLf)
            Next
        End If
        Return msg

    End Function

    ''' <summary>
    ''' true if all asset item values in ass are the same as in assFrom
    ''' if an asset item is not a double also checks whether the double vals
    ''' are within Double1999999em5
    ''' </summary>
    ''' <param name="ass">asset to check - generally the target asset</param>
    ''' <param name="assFrom">asset to check against</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Runtime.CompilerServices.Extension()>
    Public Function myCompareTo(ass As StructuralAsset, assFrom As StructuralAsset) As Boolean

        ' Two null assets match and a single null does not. Properties are then checked in turn,
        ' and the first mismatch returns False. PoissonRatio, ShearModulus,
        ' ThermalExpansionCoefficient and YoungModulus are Revit XYZ values compared with
        ' XYZ.IsAlmostEqualTo; every other property uses exact equality.
        If ass Is Nothing And assFrom Is Nothing Then Return True
        If ass Is Nothing Then Return False
        If assFrom Is Nothing Then Return False

        With assFrom
            If Not ass.Behavior = .Behavior Then Return False
            If Not ass.ConcreteBendingReinforcement = .ConcreteBendingReinforcement Then Return False
            If Not ass.ConcreteCompression = .ConcreteCompression Then Return False
            If Not ass.ConcreteShearReinforcement = .ConcreteShearReinforcement Then Return False
            If Not ass.ConcreteShearStrengthReduction = .ConcreteShearStrengthReduction Then Return False
            If Not ass.Density = .Density Then Return False
            If Not ass.Lightweight = .Lightweight Then Return False
            If Not ass.MetalReductionFactor = .MetalReductionFactor Then Return False
            If Not ass.MetalResistanceCalculationStrength = .MetalResistanceCalculationStrength Then Return False
            If Not ass.MinimumTensileStrength = .MinimumTensileStrength Then Return False
            If Not ass.MinimumYieldStress = .MinimumYieldStress Then Return False
            If Not ass.PoissonRatio.isAlmostEqualTo(.PoissonRatio) Then Return False
            If Not ass.ShearModulus.isAlmostEqualTo(.ShearModulus) Then Return False
            If Not ass.SubClass = .SubClass Then Return False
            If Not ass.ThermalExpansionCoefficient.isAlmostEqualTo(.ThermalExpansionCoefficient) Then Return False
            If Not ass.WoodBendingStrength = .WoodBendingStrength Then Return False
            If Not ass.WoodGrade = .WoodGrade Then Return False
            If Not ass.WoodParallelCompressionStrength = .WoodParallelCompressionStrength Then Return False
            If Not ass.WoodParallelShearStrength = .WoodParallelShearStrength Then Return False
            If Not ass.WoodPerpendicularCompressionStrength = .WoodPerpendicularCompressionStrength Then Return False
            If Not ass.WoodPerpendicularShearStrength = .WoodPerpendicularShearStrength Then Return False
            If Not ass.WoodSpecies = .WoodSpecies Then Return False
            If Not ass.YoungModulus.isAlmostEqualTo(.YoungModulus) Then Return False

        End With

        Return True
    End Function
    ''' <summary>
    ''' true if all asset item values in ass are the same as in assFrom
    ''' if an asset item is not a double also checks whether the double vals
    ''' are within Double1999999em5
    ''' </summary>
    ''' <param name="ass">asset to check - generally the target asset</param>
    ''' <param name="assFrom">asset to check against</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Runtime.CompilerServices.Extension()>
    Public Function myCompareTo(ass As ThermalAsset, assFrom As ThermalAsset) As Boolean

        ' Null handling matches the StructuralAsset overload, but every property, including the
        ' Double ones, is compared with exact =, so values that differ only by rounding make the
        ' assets unequal.
        If ass Is Nothing And assFrom Is Nothing Then Return True
        If ass Is Nothing Then Return False
        If assFrom Is Nothing Then Return False

        With assFrom
            If Not ass.Behavior = .Behavior Then Return False
            If Not ass.Compressibility = .Compressibility Then Return False
            If Not ass.Density = .Density Then Return False
            If Not ass.ElectricalResistivity = .ElectricalResistivity Then Return False
            If Not ass.Emissivity = .Emissivity Then Return False
            If Not ass.GasViscosity = .GasViscosity Then Return False
            If Not ass.LiquidViscosity = .LiquidViscosity Then Return False
            If Not ass.Permeability = .Permeability Then Return False
            If Not ass.Porosity = .Porosity Then Return False
            If Not ass.Reflectivity = .Reflectivity Then Return False
            If Not ass.SpecificHeat = .SpecificHeat Then Return False
            If Not ass.SpecificHeatOfVaporization = .SpecificHeatOfVaporization Then Return False
            If Not ass.ThermalConductivity = .ThermalConductivity Then Return False
            If Not ass.ThermalMaterialType = .ThermalMaterialType Then Return False
            If Not ass.TransmitsLight = .TransmitsLight Then Return False
            If Not ass.VaporPressure = .VaporPressure Then Return False
        End With

        Return True
    End Function

End Module
