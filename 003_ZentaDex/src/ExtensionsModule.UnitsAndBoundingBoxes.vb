Imports System.Data
Imports System.Drawing
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices
Imports System.Windows
Imports System.Windows.Forms
Imports Autodesk.Revit
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.DB.Mechanical
Imports Autodesk.Revit.DB.Plumbing
Imports Autodesk.Revit.UI
Imports DocumentFormat.OpenXml
Imports Word = Microsoft.Office.Interop.Word

Partial Module ExtensionsModule

    ''' <summary>
    ''' <para>this is an extension method!</para>
    ''' <para>f you pass forward a value then it set the cut for the provided planviewplane.</para>
    ''' <para>if you do not create a command then the mathod returns the height of ViewRange.GetLevelid Eg. FFL+H0</para>
    ''' </summary>
    ''' <param name="p">the view </param>
    ''' <param name="planviewPlane">the plan view plane</param>
    ''' <param name="setCutRL">this is the height of the cut above the current height</param>
    ''' <returns></returns>
    <Extension> Public Function myGetPlanCutPlane(p As ViewPlan, Optional setCutRL As Double = -999, Optional planviewPlane As PlanViewPlane = PlanViewPlane.CutPlane) As Double
        If p Is Nothing Then Return 0
        Dim vr As PlanViewRange = p.GetViewRange
        Dim locLvl = CType(vr.GetLevelId(planviewPlane).myGetElement(p.Document), Level)
        ' -999 is the marker for "read only". Any other value, including 0, is written as a new
        ' cut offset.
        If setCutRL = -999 Then
            'Get Value
            Return locLvl.ProjectElevation + vr.GetOffset(planviewPlane)
        Else
            vr.SetOffset(PlanViewPlane.CutPlane, setCutRL)
            ' The top clip is kept one unit above the cut so it never falls below the new cut
            ' height. When this branch runs, the caller gets 0 back.
            vr.SetOffset(PlanViewPlane.TopClipPlane, setCutRL + 1)
            p.SetViewRange(vr)
        End If
    End Function

    ''' <summary>
    ''' <para>sets the plan cut planes for a plan</para>
    ''' </summary>
    ''' <param name="p">view plan</param>
    ''' <param name="wRef">reference to be planned</param>
    ''' <param name="locLvl">the level start for the  level offset</param>
    ''' <param name="clipOffsets">the amount to increase and decrease the clip by</param>
    ''' <returns></returns>
    <Extension> Public Function mySetPlanCutPlanes(
                               p As ViewPlan,
                               wRef As Reference,
                               locLvl As Level,
                               Optional clipOffsets As Double = 0.1
                               ) As Double
        If p Is Nothing Then Return 0
        Dim failedEntries As List(Of PlanViewRangeError)
        Dim vr As PlanViewRange
        Dim offset As Double
        Dim cutHeight As Double
        Dim lnkIns As RevitLinkInstance = wRef.myGetLinkInstance
        Dim btTFx As Transform
        btTFx = Transform.Identity
        Dim wall As Wall = Nothing
        If lnkIns IsNot Nothing Then
            wall = TryCast(wRef.myGetElement(lnkIns.GetLinkDocument), Wall)
            btTFx = lnkIns.GetTotalTransform
        Else
            wall = TryCast(wRef.myGetElement(p.Document), Wall)
        End If
        vr = p.GetViewRange
        Dim box As BoundingBoxXYZ = wall.BoundingBox(Nothing)
        ' A linked wall's bounding box is in the link's coordinates, so both corners go through
        ' the link's total transform before any height is measured. For host walls the transform
        ' stays Identity.
        Dim btPT = btTFx.OfPoint(box.Min)
        Dim ttPT = btTFx.OfPoint(box.Max)
        ' Every offset below is measured from locLvl's elevation, so the wall base must be
        ' relative to that same level.
        offset = btPT.Z - locLvl.ProjectElevation

        vr.GetLevelId(PlanViewPlane.BottomClipPlane)
        vr.SetLevelId(PlanViewPlane.BottomClipPlane, locLvl.Id)
        vr.SetLevelId(PlanViewPlane.CutPlane, locLvl.Id)
        vr.SetLevelId(PlanViewPlane.TopClipPlane, locLvl.Id)
        vr.SetLevelId(PlanViewPlane.ViewDepthPlane, locLvl.Id)
        cutHeight = ttPT.Z - btPT.Z
        vr.SetOffset(PlanViewPlane.BottomClipPlane, offset - clipOffsets)
        If nearlyequals(offset, 0, 0.001) Or lnkIns Is Nothing Then
            ' The cut sits at mid-height of the wall when it is in the host model or its base sits
            ' on the level. A linked wall that starts off the level gets a cut a fixed 0.6 above
            ' its base. Worked example: level at 0 and a wall from 0 to 10 give bottom and depth
            ' at -0.1, cut at 5 and top at 10.1.
            vr.SetOffset(PlanViewPlane.CutPlane, offset + cutHeight / 2)
        Else
            vr.SetOffset(PlanViewPlane.CutPlane, offset + 0.6)
        End If
        vr.SetOffset(PlanViewPlane.TopClipPlane, offset + cutHeight + clipOffsets)
        vr.SetOffset(PlanViewPlane.ViewDepthPlane, offset - clipOffsets)

        ' The range is applied only when Revit reports no errors. Otherwise each error is logged
        ' and the view keeps its old range.
        failedEntries = p.CheckPlanViewRangeValidity(vr)
        If failedEntries Is Nothing OrElse failedEntries.Count < 1 Then
            p.SetViewRange(vr)
        Else
            For Each entry As PlanViewRangeError In failedEntries
                Dim ent As String = entry.ToString
                writelog("Cut Plane Set Error:" & ent, "", False, False, False, False, False, False)
            Next
        End If
    End Function
    <Extension> Public Function myDimenTextInline(d As Dimension) As Boolean

        If d Is Nothing Then Return False
        Dim dimType As DimensionType = d.GetTypeId.myGetElement(d.Document)
        If dimType Is Nothing Then Return False
        ' Returns True only when the dimension type's horizontal text mode parameter is 0.
        Return nearlyequals(dimType.Parameter(BuiltInParameter.DIM_TEXT_HORIZONTAL_MODE).AsDouble, 0, 0.00000001)
    End Function

    <Extension> Public Function myWallCoreThickness(w As Wall) As Double
        If w Is Nothing Then Return 0

        ' Returns 0 when the wall, its type or its compound structure is missing.
        Dim wt As WallType = w.GetTypeId.myGetElement(w.Document)
        If wt Is Nothing Then Return 0
        Dim cs As CompoundStructure = wt.GetCompoundStructure
        If cs Is Nothing Then Return 0
        Dim firstCoreIdx As Integer = cs.GetFirstCoreLayerIndex()
        Dim lastCoreIdx As Integer = cs.GetLastCoreLayerIndex()

        Dim csu As Double = 0
        ' Every layer from the first core index to the last is summed, ends included. For example,
        ' core layers of 0.5 and 0.25 give 0.75.
        For i = firstCoreIdx To lastCoreIdx
            csu += cs.GetLayerWidth(i)
        Next
        myWallCoreThickness = csu
    End Function

    ''' <summary>
    ''' This is an extension method
    ''' <para>this takes in an angle and returns the angle from 0 to 180 radians or degrees.</para>
    ''' </summary>
    ''' <param name="v"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Extension> Public Function angleto0to180range(v As Double, Optional asDegrees As Boolean = False) As Double
        If asDegrees Then
            ' The angle folds by 180, not 360, so opposite directions give the same result. For
            ' example, 270 gives 90 and -45 gives 135.
            Do Until v <= 180.000001
                v -= 180
            Loop
            Do Until v >= -0.0000001
                v += 180
            Loop
            ' Values within tolerance of either end are snapped exactly to that end, so both 0 and
            ' 180 can be returned.
            If nearlyequals(v, 0, 0.00000001) Then v = 0
            If nearlyequals(v, 180, 0.00000001) Then v = 180
            Return v
        End If
        Do Until v <= System.Math.PI
            v -= System.Math.PI
        Loop
        Do Until v >= -0.0000001
            v += System.Math.PI
        Loop
        If nearlyequals(v, 0, 0.00000001) Then v = 0
        If nearlyequals(v, System.Math.PI, 0.00000001) Then v = System.Math.PI
        Return v
    End Function

    ''' <summary>
    ''' this is an extension method!
    ''' <para>this rturns a vector from 0 to 2pi radians</para>
    ''' </summary>
    ''' <param name="v">angle in radians</param>
    ''' <returns>xyz</returns>
    <Extension> Public Function angletoVector(v As Double, Optional asDegrees As Boolean = False) As Xyz
        If asDegrees Then v = v * System.Math.PI / 180
        ' The angle is normalised into 0 to 2π before it becomes a unit vector in the XY plane.
        Do While v > System.Math.PI * 2
            v -= System.Math.PI * 2
        Loop
        Do While v < -0.0000001
            v += System.Math.PI * 2
        Loop
        ' Axis directions return exact vectors, so the cos and sin rounding near zero never leaks
        ' into them.
        If nearlyequals(v, 0, 0.00000001) Then Return New Xyz(1, 0, 0)
        If nearlyequals(v, System.Math.PI / 2, 0.00000001) Then Return New Xyz(0, 1, 0)
        If nearlyequals(v, System.Math.PI, 0.00000001) Then Return New Xyz(-1, 0, 0)
        If nearlyequals(v, System.Math.PI * 1.5, 0.00000001) Then Return New Xyz(0, -1, 0)
        Return New Xyz(System.Math.Cos(v), System.Math.Sin(v), 0)
    End Function

    ' Given a Row object, insert a copy of the row object before the provided reference row, rename all the
    ' rowIndexes and cell referenece properties of the copy row and sheet.
    <System.Runtime.CompilerServices.Extension>
    Public Function CopyToLine(ByVal refRow As DocumentFormat.OpenXml.Spreadsheet.Row, ByVal rowIndex As UInt32, ByVal sheetData As DocumentFormat.OpenXml.Spreadsheet.SheetData) As DocumentFormat.OpenXml.Spreadsheet.Row

        ' Insert a row in sheetData before refRow
        Dim newRow As DocumentFormat.OpenXml.Spreadsheet.Row = refRow.CloneNode(True)

        ' Get collection of all the rows in sheetData for the given worksheet,
        ' iterate over all the rows and adjust the cell references and rowIndexes of all the rows that should follow the inserted blank row.
        Dim rows = sheetData.Descendants(Of DocumentFormat.OpenXml.Spreadsheet.Row).Where(Function(r As DocumentFormat.OpenXml.Spreadsheet.Row)
                                                                                              Return r.RowIndex.Value > rowIndex
                                                                                          End Function)
        Dim newRowIndex As UInt32
        For Each r In rows
            ' Every row after rowIndex moves down one row. Its cell references are rewritten by
            ' swapping the old row number for the new one, so A12 in row 12 becomes A13.
            newRowIndex = Convert.ToUInt32(r.RowIndex.Value + 1)
            For Each c In r.Elements(Of DocumentFormat.OpenXml.Spreadsheet.Cell)()
                c.CellReference = New StringValue(c.CellReference.Value.Replace(r.RowIndex.Value.ToString(), newRowIndex.ToString()))
            Next
            ' Update the RowIndex.
            r.RowIndex = New UInt32Value(newRowIndex)
        Next
        ' The clone keeps refRow's RowIndex and cell references as they were cloned.
        sheetData.InsertBefore(newRow, refRow)
        Return newRow
    End Function
    ''' <summary>
    ''' <para>converts a reverse length measurement such as 3.25 to 3' - 3"</para>
    ''' </summary>
    ''' <param name="value">a reverse feet measurement</param>
    ''' <returns>    
    ''' 3' - 3 1/2"
    ''' </returns>
    <Extension> Public Function decimalFeettoFeetandInches(value As Double) As String

        Dim feet As Integer = System.Math.Floor(value)
        Dim remainderInches As Double = value - feet
        Dim inches As Integer = System.Math.Floor(remainderInches / (1 / 12))
        Dim remainderFt As Double = remainderInches - inches * 1.0 / 12
        Dim fraction As Double = 2
        If remainderFt > 0.000000000001 Then
            ' The leftover is rounded to the nearest 1/256 inch. The loop then finds the largest
            ' power of two that divides it, which reduces the fraction.
            Dim fr As Integer = System.Math.Round(remainderFt / (1 / 12 / 256))
            Do Until fr Mod fraction <> 0 Or fraction > 256
                fraction *= 2
            Loop
            ' Worked example: 3.5208333 feet gives 3 feet, 3 inches and 64/256, so the output is
            ' 3' - 3 1/4".
            Return feet & "' - " & inches & " " & CInt(fr / (fraction / 2)) & "/" & CInt(256 / (fraction / 2)) & """"
        Else
            Return feet & "' - " & inches & """"
        End If

    End Function

    ''' <summary>
    ''' <para>converts decimal value to cm and visa versa(reverse)</para>
    ''' </summary>
    ''' <param name="value">decimal value as a double</param>
    ''' <param name="reverse">set true to convert from cm to decimal feet</param>
    ''' <returns>cm</returns>
    <Extension> Public Function feetToCentimetre(value As Double, Optional reverse As Boolean = False) As Double
        'https://stackoverflow.com/questions/29220200/convert-a-length-in-meter-to-different-units-like-inches-feets-and-mm-etc
        If Not reverse Then
            Return value * 30.48
        End If
        Return value / 30.48
    End Function

    ''' <summary>
    ''' <para>takes a text value such as 3' - 3" and converts it to a real decimal foot value</para>
    ''' </summary>
    ''' <param name="value">3' - 3"</param>
    ''' <returns>3.25</returns>
    <Extension> Public Function feetToDecimalFeet(value As String) As String
        If String.IsNullOrWhiteSpace(value) Then Return 0
        If value.Contains(Chr(34)) Or value.Contains("'") Then
            ' " - " is collapsed so that feet, inches and a fraction each become one
            ' space-separated token.
            If value.Contains(" - ") Then value = value.Replace(" - ", " ")
            Dim fraction As Double = 0
            Dim dimStr As String() = value.Split(" "c)
            For i As Integer = 0 To dimStr.GetUpperBound(0)
                If dimStr(i).Contains(Chr(39)) Then
                    ' Worked example: 3' - 3 1/2" gives 3 + 3/12 + (1/2)/12 = 3.2916667. A bare
                    ' number with no mark is treated as inches.
                    fraction += CDbl(dimStr(i).Replace(Chr(39), ""))
                ElseIf dimStr(i).Contains(Chr(34)) Then
                    dimStr(i) = dimStr(i).Replace(Chr(34), "")
                    If dimStr(i).Contains("/") Then
                        Dim txt As String() = dimStr(i).Split("/"c)
                        fraction += (CDbl(txt(0)) / CDbl(txt(1))) / 12
                    Else
                        fraction += (CDbl(dimStr(i).Replace(Chr(34), "")) / 12)
                    End If
                ElseIf Not String.IsNullOrEmpty(dimStr(i)) Then
                    Try
                        ' A bare token that does not parse as a number is skipped, so it adds
                        ' nothing.
                        fraction += (CDbl(dimStr(i)) / 12)
                    Catch ex As Exception

                    End Try
                End If
            Next
            Debug.Print(value & " converted to: " & fraction.ToString)
            Return fraction
        Else
            ' Text with neither a foot mark nor an inch mark is returned unchanged. The result is
            ' therefore not always a number.
            Return value
        End If
    End Function

    ''' <summary>
    ''' <para>converts decimal foot to meter or reverse</para>
    ''' </summary>
    ''' <param name="value">the double value</param>
    ''' <param name="reverse">when set to yes the method will convert from meter to feet.</param>
    ''' <returns>meter</returns>
    <Extension> Public Function feetToMeter(value As Double, Optional reverse As Boolean = False) As Double
        If reverse = False Then
            Return value * 0.3048
        End If
        Return value / 0.3048
    End Function

    ''' <summary>
    ''' <para>converts decimal value to mm and visa versa(reverse)</para>
    ''' </summary>
    ''' <param name="value">decimal value as a double</param>
    ''' <param name="reverse">set true to convert from mm to decimal feet</param>
    ''' <returns>mm</returns>
    <Extension> Public Function feetToMM(value As Double, Optional reverse As Boolean = False) As Double
        If reverse = False Then
            Return value * 304.8
        End If
        Return value / 304.8
    End Function

    ''' <summary>
    ''' this is an extension method!
    ''' <para>This method returns a list of parameters for a element e that have a Par that matches Par</para>
    ''' </summary>
    ''' <param name="e">element</param>
    ''' <param name="Par">Parameter Name</param>
    ''' <returns>list of parameters</returns>
    <Extension> Public Function getParameters(e As Object, Par As String) As List(Of Parameter)
        Dim ty = TryCast(e, Element)
        Dim plist As New List(Of Parameter)
        If ty Is Nothing Then Return plist
        ' Every parameter whose definition name matches exactly is returned, so duplicates with
        ' the same name all appear.
        For Each p As Parameter In ty.Parameters
            If p.Definition.Name = Par Then plist.Add(p)
        Next
        Return plist
    End Function

    ''' <summary>
    ''' <para>Converts a hex value to a decimal</para>
    ''' </summary>
    ''' <param name="v">hex value ff4acb</param>
    ''' <returns>integer</returns>
    <Extension> Public Function hextointeger(v As String) As String
        'https://stackoverflow.com/questions/32343477/converting-hex-to-decimal-in-vb
        Return Convert.ToInt32(v, 16)
    End Function

    ''' <summary>
    ''' <para>checks if two numbers are the same</para>
    ''' </summary>
    ''' <param name="x">number X</param>
    ''' <param name="y">number Y</param>
    ''' <returns>true/false</returns>
    <Extension> Public Function integerMatches(x As Double, y As Double) As Boolean
        ' Both values are truncated toward zero, so 2.1 and 2.9 match, and so do -0.5 and 0.5.
        ' Values outside the Integer range throw.
        Dim a As Integer = CInt(System.Math.Truncate(x))
        Dim b As Integer = CInt(System.Math.Truncate(y))
        Return a = b
    End Function

    ''' <summary>
    ''' <para>converts an integer value into a hexcode</para>
    ''' </summary>
    ''' <param name="v">12354581697</param>
    ''' <returns>hexcode</returns>
    <Extension> Public Function integertohex(v As Integer) As String
        'https://stackoverflow.com/questions/613552/c-convert-int-to-hex-in-string
        Return v.ToString("X")
    End Function

    ''' <summary>
    ''' this is an extension method!
    ''' <para>Checks if an xyz vector is at 0,1,2,3 90, 180,270, 360 radians to the second xyz</para>
    ''' </summary>
    ''' <param name="v1">vector one</param>
    ''' <param name="v2">vector two</param>
    ''' <returns></returns>
    <Extension> Public Function isAtRightAngles(v1 As XYZ, v2 As XYZ) As Boolean
        If v1 Is Nothing Or v2 Is Nothing Then Return False
        Dim v1a As Double
        Dim v2a As Double
        ' Vectors that are nearly equal, or whose angles match, also count as true here. Parallel
        ' therefore passes along with perpendicular.
        If nearlyequals(v1, v2, 0.001, False, True, -1) Then Return True
        v1a = vectorToAngle(v1, True, False, True, Nothing, False)
        v2a = vectorToAngle(v2, True, False, True, Nothing, False)
        If nearlyequals(v1a, v2a, 0.00000001) Then Return True
        ' Only a difference of 90 is accepted here.
        If nearlyequals(System.Math.Abs(v1a - v2a), 90, 0.00000001) Then Return True
        Debug.Print(v1a & " : " & v2a)
        Return False

    End Function

    <Extension> Public Function isempty(il As IList(Of Leader)) As Boolean
        If il Is Nothing OrElse il.Count = 0 Then Return True
        Return False
    End Function
    ''' <summary>
    ''' <para>Check elements of the category of '&lt;Imported Categories&gt;' which represents Imported Categories.</para>
    ''' <para>Currently identifies them by whether the Category Id is greater than zero and some sample category exclusions.</para>
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Function isImportedCategory(ByVal cat As Autodesk.Revit.DB.Category) As Boolean
        If cat IsNot Nothing Then
            ' Built-in categories have negative ids. A positive id that allows none of the four
            ' features listed is taken to be an imported category.
            If cat.Id.IntegerValue > 0 AndAlso Not cat.AllowsBoundParameters AndAlso Not cat.CanAddSubcategory AndAlso Not cat.HasMaterialQuantities AndAlso Not cat.IsCuttable Then Return True
            Return False
        Else
            Return False
        End If
    End Function

    <Extension()> Public Function isSquareRadianAngle(ByVal rad As Double,
                                                  Optional ByVal tol As Double = 0.001) As Boolean
        Do While rad < 0
            rad += System.Math.PI * 2
        Loop
        Do While rad > System.Math.PI * 2
            rad -= System.Math.PI * 2
        Loop
        ' Zero is matched with a fixed tight tolerance, while the other quarter turns use tol.
        If nearlyequals(rad, 0, 0.00000001) Then Return True
        If nearlyequals(rad, System.Math.PI / 2, tol) Then Return True
        If nearlyequals(rad, System.Math.PI, tol) Then Return True
        If nearlyequals(rad, System.Math.PI * 1.5, tol) Then Return True
        If nearlyequals(rad, System.Math.PI * 2, tol) Then Return True
        Return False
    End Function

    <Extension()> Public Function isSquareDegreeAngle(ByVal deg As Double) As Boolean
        ' Stepping negative values by 90 keeps a multiple of 90 a multiple of 90, so -90 lands on
        ' 0.
        Do While deg < 0
            deg += 90
        Loop
        Do While deg > 360
            deg -= 360
        Loop
        If nearlyequals(deg, 0, 0.00000001) Then Return True
        If nearlyequals(deg, 90, 0.00000001) Then Return True
        If nearlyequals(deg, 180, 0.00000001) Then Return True
        If nearlyequals(deg, 270, 0.00000001) Then Return True
        If nearlyequals(deg, 360, 0.00000001) Then Return True
        Return False
    End Function

    <Extension>
    Public Function midPtOutline(ol As Outline) As Xyz
        'https://forums.autodesk.com/t5/revit-api-forum/get-the-centre-of-a-bounding-box/td-p/6871561

        Return (ol.MaximumPoint + ol.MinimumPoint) / 2.0
    End Function

    <Extension>
    Public Function midPtUV(uvbb As BoundingBoxUV) As XYZ
        Dim mid = uvbb.Max.Add(uvbb.Min).Divide(2)
        ' U maps to X and V maps to Z, so the midpoint lies on a vertical plane at Y = 0.
        Return New XYZ(mid.U, 0, mid.V)
    End Function
    <Extension> Public Function UVWidth(uvbb As BoundingBoxUV) As Double
        Return uvbb.Max.U - uvbb.Min.U
    End Function
    <Extension> Public Function UVHeight(uvbb As BoundingBoxUV) As Double
        Return uvbb.Max.V - uvbb.Min.V
    End Function

    ''' <summary>
    ''' <para>adds one list of fields to another</para>
    ''' </summary>
    ''' <param name="flds">the source Field list</param>
    ''' <param name="flds2">the field list to be added to the first one</param>
    ''' <returns>combined lst</returns>
    <Extension> Public Function myAddFields(ByRef flds As List(Of Word.Field), flds2 As List(Of Word.Field)) As List(Of Word.Field)
        ' flds is changed in place and also returned.
        For Each f In flds2
            flds.Add(f)
        Next
        Return flds
    End Function

    <Extension> Public Function myAddList(l As List(Of String), l1 As List(Of String)) As List(Of String)
        ' When one list is Nothing, the other is returned as the same reference. When both are
        ' Nothing, the result is Nothing.
        If l Is Nothing Then Return l1
        If l1 Is Nothing Then Return l
        For Each item In l1
            ' Items already in l are skipped, and l grows as items are added, so repeats inside l1
            ' are added only once. l itself is changed.
            If l.Contains(item) = False Then l.Add(item)
        Next
        Return l
    End Function

    ''' <summary>
    ''' this is an extension method!
    ''' <para>adds a specificed number of rets "r"s to the end of a string</para>
    ''' </summary>
    ''' <param name="value"></param>
    ''' <param name="cnt"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Extension> Public Function myAddRet(value As String, Optional cnt As Integer = 1, Optional addtab As Boolean = False) As String
        For i = 1 To cnt
            value &= vbNewLine
        Next
        If addtab Then value &= vbTab
        Return value
    End Function

    ''' <summary>
    ''' Extension method!
    ''' <para>Takes in a xyz point and and 1 extra to the z value or whatever is provided through addValue</para>
    ''' </summary>
    ''' <param name="pt1">xyz</param>
    ''' <param name="addVal">double</param>
    ''' <returns></returns>
    <Extension> Public Function myAddZ(pt1 As XYZ, Optional addVal As Double = 1) As XYZ
        If pt1 Is Nothing Then Return Nothing
        Return New XYZ(pt1.X, pt1.Y, pt1.Z + addVal)
    End Function

    ''' <summary>
    ''' find the angle for pt from vertical in radians
    ''' </summary>
    ''' <param name="pt"></param>
    ''' <returns>a radian</returns>
    <Extension()>
    Public Function myAngle(pt As XYZ, Optional asRadian As Boolean = True) As Double
        Return pt.vectorToAngle(False, asRadian, False, Nothing, False)
    End Function

    ''' <summary>
    ''' extension method - Shapes.BoundingBoxUV
    ''' <para>gets the area of a uvbb</para>
    ''' </summary>
    ''' <param name="ol">bounding box uv</param>
    ''' <returns>the area</returns>
    <Extension()>
    Public Function myArea(ol As BoundingBoxUV) As Double
        Return (ol.Max.U - ol.Min.U) * (ol.Max.V - ol.Min.V)
    End Function

    ''' <summary>
    ''' <para>creates a categorySet and adds a Category to it</para>
    ''' </summary>
    ''' <param name="cat">the category to be used</param>
    ''' <returns>the catetgory test created</returns>
    <Extension()> Public Function myAsCategorySet(cat As Category) As CategorySet
        Dim cats As New CategorySet
        ' A null category gives an empty set rather than Nothing.
        If cat Is Nothing Then Return cats
        cats.Insert(cat)
        Return cats
    End Function

    ''' <summary>
    ''' <para>returns 1 or 0 based on the vaue of true or false</para>
    ''' </summary>
    ''' <param name="val"></param>
    ''' <returns></returns>
    <Extension> Public Function myAsInteger(val As Boolean) As Integer
        If val Then Return 1
        Return 0
    End Function

    ''' <summary>
    ''' get the points of a toppograpgy
    ''' </summary>
    ''' <param name="top"></param>
    ''' <returns></returns>
    <Extension()>
    Public Function myAsMeshPoints(top As Autodesk.Revit.DB.Architecture.TopographySurface) As List(Of XYZ)
        'https://forums.autodesk.com/t5/revit-api-forum/farthest-point-away-from-topography/td-p/4196960
        Dim obs As GeometryElement = top.get_Geometry(New Options())

        For Each obj As GeometryObject In obs
            Dim msh As Mesh = TryCast(obj, Mesh)
            If msh IsNot Nothing Then
                ' Only the vertices of the first mesh are returned. With no mesh in the geometry
                ' the result is Nothing.
                Return msh.Vertices
            End If
        Next
        Return Nothing
    End Function

    '''<summary>
    ''' <para>Checks if a text is true, t, false or f returns true or false</para>
    ''' </summary>
    ''' <param name="val"></param>
    ''' <returns>true or false</returns>
    <Extension> Public Function myisTrueFalse(val As String) As Boolean
        If String.IsNullOrEmpty(val) Then Return False
        Dim lcv As String = val.ToLower
        ' This checks whether the text is a recognised true/false word, not its value, so "false"
        ' returns True. The match ignores case.
        If lcv = "true" OrElse lcv = "false" OrElse lcv = "t" OrElse lcv = "f" Then Return True
        Return False

    End Function


    ''' <summary>
    ''' <para>converts a true false to yes or '-'</para>
    ''' </summary>
    ''' <param name="val"></param>
    ''' <returns></returns>
    <Extension()>
    Public Function myasyesno(val As Boolean) As String
        If val Then Return "yes"
        Return "-"
    End Function

    ''' <summary>
    ''' this is an extension method!
    ''' <para>Returns the height of a bounding box</para>
    '''  <para>Runs off of the box Transform so rotated items will not be correct</para>
    ''' </summary>
    ''' <param name="bb"></param>
    ''' <returns></returns>
    <Extension()> Public Function myBBHeight(bb As BoundingBoxXYZ, Optional isPlan As Boolean = False) As Double
        If bb Is Nothing Then Return 0
        If isPlan = False Then
            ' The box Transform is ignored, so the values are in box coordinates. In plan, the Y
            ' extent counts as the height.
            Return System.Math.Abs(bb.Max.Z - bb.Min.Z)
        End If
        Return System.Math.Abs(bb.Max.Y - bb.Min.Y)
    End Function

    ''' <summary>
    '''  this is an extension method!
    ''' <para>gets the width of a bounding box by calculating the distance between two points</para>
    '''  <para>Runs off of the box Transform so rotated items will not be correct</para>
    ''' </summary>
    ''' <param name="bb"></param>
    ''' <returns></returns>
    <Extension()> Public Function myBBWidth(bb As BoundingBoxXYZ, Optional isplan As Boolean = False) As Double
        If bb Is Nothing Then Return 0
        If Not isplan Then
            ' Outside plan, width is the XY diagonal taken at the bottom of the box.
            Return bb.Min.FindDistance(New XYZ(bb.Max.X, bb.Max.Y, bb.Min.Z), False)
        Else
            Return System.Math.Abs(bb.Max.X - bb.Min.X)
        End If
    End Function


    ''' <summary>
    ''' extension method
    ''' <para>Gets the 4 plan lines of a bounding box</para>
    ''' </summary>
    ''' <param name="bb">BoudingBoxXYZ</param>
    ''' <returns>array of lines</returns>
    <Extension()> Public Function myBoundingBoxasPlanLines(bb As BoundingBoxXYZ) As Line()
        Dim tt As Transform = bb.Transform
        ' The corners run min, (maxX,minY), max, (minX,maxY), so the four lines form a closed loop
        ' at Min.Z. A box with no width or depth in plan makes Line.CreateBound throw.
        Dim p1t = tt.OfPoint(bb.Min)
        Dim p2t = tt.OfPoint(New XYZ(bb.Max.X, bb.Max.Y, bb.Min.Z))
        Dim p3t = tt.OfPoint(New XYZ(bb.Max.X, bb.Min.Y, bb.Min.Z))
        Dim p4t = tt.OfPoint(New XYZ(bb.Min.X, bb.Max.Y, bb.Min.Z))
        Dim l1 = Line.CreateBound(p1t, p3t)
        Dim l2 = Line.CreateBound(p3t, p2t)
        Dim l3 = Line.CreateBound(p2t, p4t)
        Dim l4 = Line.CreateBound(p4t, p1t)
        Return {l1, l2, l3, l4}
    End Function

    ''' <summary>
    ''' this is an extension method!
    ''' <para>gets the 8 points of a bounding box</para>
    ''' </summary>
    ''' <param name="bb">BoudingBoxXYZ</param>
    ''' <returns>List of Xyz</returns>
    <Extension()> Public Function myBoundingBoxasPts(bb As BoundingBoxXYZ) As List(Of XYZ)
        Dim tt As Transform = bb.Transform
        Dim pts As New List(Of XYZ)
        Dim p1t = tt.OfPoint(bb.Min)
        Dim p2t = tt.OfPoint(New XYZ(bb.Max.X, bb.Max.Y, bb.Min.Z))
        Dim p3t = tt.OfPoint(New XYZ(bb.Max.X, bb.Min.Y, bb.Min.Z))
        Dim p4t = tt.OfPoint(New XYZ(bb.Min.X, bb.Max.Y, bb.Min.Z))
        pts.AddRange({p1t, p3t, p2t, p4t})
        ' tf is the vertical edge in world coordinates. Adding it to the four base corners gives
        ' the top four, so points 5 to 8 sit above points 1 to 4.
        Dim tf = tt.OfPoint(bb.Max).Subtract(p2t)
        pts.Add(p1t.Add(tf))
        pts.Add(p3t.Add(tf))
        pts.Add(p2t.Add(tf))
        pts.Add(p4t.Add(tf))
        Return pts
    End Function

    ''' <summary>
    ''' extension method
    ''' <para>Gets the 4 points of a vertical bounding box</para>
    ''' </summary>
    ''' <param name="bb">BoudingBoxXYZ</param>
    ''' <returns>list of points</returns>
    <Extension()> Public Function myVerticalBoundingBoxasPts(bb As BoundingBoxXYZ) As List(Of XYZ)
        Dim tt As Transform = bb.Transform
        Dim pts As New List(Of XYZ)
        Dim p1t = tt.OfPoint(bb.Min)
        Dim p3t = tt.OfPoint(bb.Max)
        Dim p2t = tt.OfPoint(New XYZ(bb.Max.X, bb.Max.Y, bb.Min.Z))
        Dim p4t = tt.OfPoint(New XYZ(bb.Min.X, bb.Min.Y, bb.Max.Z))
        pts.AddRange({p1t, p2t, p3t, p4t})
        Return pts
    End Function
    ''' <summary>
    ''' this is an extension method! (Builtincategory)
    ''' <para>gets the category of the builtincategory</para>
    ''' </summary>
    ''' <param name="cat">buwiltincategory</param>
    ''' <returns>the Category</returns>
    <Extension> Public Function myBuiltinCategoryAsCategory(cat As BuiltInCategory) As Category
        ' The category is looked up in the document held by MYactiveDoc.doc, not in one the caller
        ' passes in.
        Return Category.GetCategory(MYactiveDoc.doc, cat)
    End Function

    ''' <summary>
    ''' gets the builtincategory for the category
    ''' </summary>
    ''' <param name="cat"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Extension> Public Function myCategoryasBuiltinCategory(cat As Category) As BuiltInCategory
        If cat Is Nothing Then Return BuiltInCategory.INVALID
        ' The category id is cast straight to the enum. A non-built-in category gives a value that
        ' is not a named BuiltInCategory.
        Return CType(cat.Id.IntegerValue, BuiltInCategory)

    End Function

    ''' <summary>
    ''' <para>determins the value of a shaeparameter to warp in the provided area</para>
    ''' <para>provide the same value as is in the shared parameter for that variable and true to look for it</para>
    ''' </summary>
    ''' <param name="area"></param>
    ''' <param name="comm"></param>
    ''' <param name="office"></param>
    ''' <param name="exterior"></param>
    ''' <param name="floor"></param>
    ''' <param name="vert"></param>
    ''' <param name="store"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Extension> Public Function myCheckAreaType(area As Autodesk.Revit.DB.Area, Optional comm As Boolean = True, Optional office As Boolean = True, Optional exterior As Boolean = True, Optional [floor] As Boolean = True, Optional vert As Boolean = True, Optional store As Boolean = True) As Boolean
        Dim cmarea = area.get_Parameter(BuiltInParameter.ROOM_OCCUPANCY).AsString
        If cmarea Is Nothing Then Return False
        ' The match is a case-sensitive substring test. The first enabled flag whose text is found
        ' decides the result.
        If comm And cmarea.Contains("Common") Then
            Return True
        ElseIf office And cmarea.Contains("Office") Then
            Return True
        ElseIf exterior And cmarea.Contains("Ext") Then
            Return True
        ElseIf floor And cmarea.Contains("Flo") Then
            Return True
        ElseIf vert And cmarea.Contains("Vert") Then
            Return True
        ElseIf store And cmarea.Contains("Store") Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' this is an extension method!
    ''' <para>creates a clone of a datagridviewrow</para>
    ''' </summary>
    ''' <param name="row">datagridviewrow</param>
    ''' <returns>datagridviewrow</returns>
    <Extension()> Public Function myCloneWithValues(row As System.Windows.Forms.DataGridViewRow) As DataGridViewRow

        ' Get a clone of this row
        Dim _clone As DataGridViewRow = row.Clone()

        ' Copy values from all the cells of the current row to the cloned row.
        For i As Integer = 0 To row.Cells.Count - 1 Step 1
            ' Each cell's value is copied onto the clone by index. The clone is not added to any
            ' grid.
            _clone.Cells(i).Value = row.Cells(i).Value
        Next

        Return _clone

    End Function

End Module
