' Extension helpers for the Revit API that work on families, family types and views. They
' tessellate curve loops into point lists, activate and rename family types, list a family's types
' and an instance's materials, and build bounding boxes for elevation and section views. They also
' compare two plan view ranges and compute nine anchor points around a bounding box for placing
' tags. Ids are turned into elements through myGetElement. Writes to the model need an open
' transaction: myActivate starts one when none is open, but myGetFamilyName never does.
Imports Autodesk.Revit.DB

Partial Module ExtensionsModule

    ''' <summary>
    ''' Samples each curve of the loop at evenly spaced normalized parameters and returns the
    ''' points. pts is ByRef, so a caller can pass one list across several loops and keep adding to
    ''' it. With dist at 0 the number of divisions per curve comes from Revit's own tessellation
    ''' instead of the spacing.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()> Public Function myTesselateForSiteByDist(cl As CurveLoop, Optional dist As Double = 4, Optional ByRef pts As List(Of XYZ) = Nothing) As List(Of XYZ)

        Dim divisions As Integer

        If (pts Is Nothing) Then pts = New List(Of XYZ)

        For Each c As Curve In cl
            Dim cpts As New List(Of XYZ)
            divisions = c.Tessellate.Count - 1
            If dist <> 0 Then
                ' The Double is rounded into the Integer, so for a 10-unit curve with dist 4 the
                ' result 2.5 rounds to 2, and 10/3 gives 3. With 3 divisions the curve is sampled
                ' at parameters 0, 1/3, 2/3 and 1, giving four points.
                divisions = c.ApproximateLength / dist
            End If
            ' Keeps a curve shorter than half of dist at one division, so both of its endpoints
            ' are still sampled and the division below never divides by zero.
            If divisions < 1 Then divisions = 1
            ' The range includes both 0 and divisions, so each curve gives its start and end
            ' point. Where one curve ends and the next begins, the shared point is dropped by the
            ' comparer check below.
            For i As Double = 0 To divisions
                Dim param As Double = i / divisions
                ' Passing True makes the parameter normalized, running from 0 to 1 over the curve.
                ' Origin of the returned transform is the point on the curve.
                Dim pt As XYZ = c.ComputeDerivatives(param, True).Origin
                If Not pts.Contains(pt, New XyzXYOnlyEqualityComparer) Then pts.Add(pt)
            Next
        Next
        Return pts
    End Function

    ''' <summary>
    ''' Returns True on every path. When the document is already modifiable, a transaction is open,
    ''' so the method activates the type in place. Otherwise it wraps the call in its own
    ''' transaction, because Revit does not allow a second transaction to start inside one that is
    ''' open.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()> Public Function myActivate(fs As FamilySymbol) As Boolean
        If fs.IsActive Then Return True

        If fs.Document.IsModifiable Then
            fs.Activate()
            Return True
        Else
            Dim t As New Transaction(fs.Document, "Activate Family")
            t.Start()
            fs.Activate()
            t.Commit()
            Return True
        End If
    End Function

    ''' <summary>
    ''' A Nothing document falls back to MYactiveDoc.doc. The method collects all FamilySymbol
    ''' element types and keeps only those that cast to AnnotationSymbolType.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()> Public Function myGetAnnotationSymbolTypes(doc As Document) As List(Of AnnotationSymbolType)

        If doc Is Nothing Then doc = MYactiveDoc.doc

        Dim fec As New FilteredElementCollector(doc)

        fec.OfClass(GetType(FamilySymbol)).WhereElementIsElementType()

        Dim annosym = New List(Of AnnotationSymbolType)

        For Each e As FamilySymbol In fec
            Dim t As AnnotationSymbolType = TryCast(e, AnnotationSymbolType)
            If Not t Is Nothing Then annosym.Add(t)
        Next
        Return annosym
    End Function

    ''' <summary>
    ''' Goes through the family's types and returns the first placed instance that
    ''' getFamilyInstanceOfFamilyType finds for any of them. It returns Nothing if no type has an
    ''' instance. The ids come from a set, so which instance comes back first is not fixed.
    ''' </summary>
    Public Function myGetFamilyInstaceofFamily(f As Family) As FamilyInstance
        If f Is Nothing Then Return Nothing
        For Each id As ElementId In f.GetFamilySymbolIds()
            Dim fi As FamilyInstance = getFamilyInstanceOfFamilyType(TryCast(myGetElement(id, Nothing), FamilySymbol), Nothing)
            If Not fi Is Nothing Then
                Return fi
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Reads the family name of an element and can also rename it. If newValue is left as the
    ''' "NotSet" sentinel, the method only reads. updated becomes True only when a write happens and
    ''' is not reset at the start. When a write succeeds, the name returned is the new one. No
    ''' transaction is opened here, so renaming needs a modifiable document.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()> Public Function myGetFamilyName(elem As Element, Optional ByVal newValue As String = "NotSet", Optional ByRef updated As Boolean = False) As String
        If elem Is Nothing Then Return Nothing

        Dim fi As FamilyInstance = TryCast(elem, FamilyInstance)
        Dim s As String = ""
        If Not fi Is Nothing Then

            ' For an instance, the rename goes to the Family itself, so every type and instance of
            ' that family takes the new name.
            If Not newValue.Equals("NotSet") Then

                s = fi.Symbol.Family.Name
                If Not s = newValue Then
                    fi.Symbol.Family.Name = newValue
                    updated = True
                End If
            End If
            Return fi.Symbol.Family.Name
        End If

        Dim fam As Family = TryCast(elem, Family)
        If Not fam Is Nothing Then
            If Not newValue.Equals("NotSet") AndAlso Not fam.Name = newValue Then
                fam.Name = newValue
                updated = True
            End If
            Return fam.Name
        End If

        Dim et As ElementType = TryCast(elem, ElementType)
        If et Is Nothing Then

            ' The checks compare exact runtime types, so a subclass of Wall, RoofBase or Floor
            ' falls through to the generic type-id branch. That branch reads
            ' SYMBOL_FAMILY_NAME_PARAM from the element's type.
            Dim t As Type = elem.GetType()

            If t Is GetType(Wall) Then
                If Not newValue.Equals("NotSet") Then
                    s = DirectCast(elem, Wall).WallType.Parameter(BuiltInParameter.SYMBOL_FAMILY_NAME_PARAM).AsString()
                    If Not s = newValue Then
                        DirectCast(elem, Wall).WallType.Parameter(BuiltInParameter.SYMBOL_FAMILY_NAME_PARAM).Set(newValue)
                        updated = True
                    End If
                End If

                Return (DirectCast(elem, Wall)).WallType.Parameter(BuiltInParameter.SYMBOL_FAMILY_NAME_PARAM).AsString()
            ElseIf t Is GetType(RoofBase) Then
                 If Not newValue.Equals("NotSet") Then
                    s = DirectCast(elem, RoofBase).RoofType.Parameter(BuiltInParameter.SYMBOL_FAMILY_NAME_PARAM).AsString()
                    If Not s = newValue Then
                        DirectCast(elem, RoofBase).RoofType.Parameter(BuiltInParameter.SYMBOL_FAMILY_NAME_PARAM).Set(newValue)
                        updated = True

                    End If
                 End If
               
                Return (DirectCast(elem, RoofBase)).RoofType.Parameter(BuiltInParameter.SYMBOL_FAMILY_NAME_PARAM).AsString()

            ElseIf t Is GetType(Floor) Then
                If Not newValue.Equals("NotSet") Then
                    s = DirectCast(elem, Floor).FloorType.Parameter(BuiltInParameter.SYMBOL_FAMILY_NAME_PARAM).AsString()
                    If Not s = newValue Then
                        DirectCast(elem, Floor).FloorType.Parameter(BuiltInParameter.SYMBOL_FAMILY_NAME_PARAM).Set(newValue)
                        updated = True
                    End If
                End If
                Return (DirectCast(elem, Floor)).FloorType.Parameter(BuiltInParameter.SYMBOL_FAMILY_NAME_PARAM).AsString()
            Else
                Dim id As ElementId = elem.GetTypeId()
                ' An element without a type returns an empty string, and no rename is tried.
                If Not id.Equals(ElementId.InvalidElementId) Then
                    If Not newValue.Equals("NotSet") Then
                        s = myGetElement(id, elem.Document).Parameter(BuiltInParameter.SYMBOL_FAMILY_NAME_PARAM).AsString()
                        If Not s = newValue Then
                            ' If the parameter refuses the value, updated is set back to False and
                            ' the old name is read and returned.
                            Try
                                myGetElement(id, elem.Document).Parameter(BuiltInParameter.SYMBOL_FAMILY_NAME_PARAM).Set(newValue)
                                updated = True
                            Catch ex As Exception
                                updated = False
                            End Try
                        End If
                    End If
                    Return myGetElement(id, elem.Document).Parameter(BuiltInParameter.SYMBOL_FAMILY_NAME_PARAM).AsString()
                End If
                Return ""
            End If

        Else
            If Not newValue.Equals("NotSet") Then
                ' A FamilySymbol is renamed through its Family and returns early. It gives back
                ' either the new name or the unchanged one without reading the parameter again.
                Dim fs As FamilySymbol = TryCast(et, FamilySymbol)
                If Not fs Is Nothing Then
                    s = fs.Family.Name
                    If Not s = newValue Then
                        fs.Family.Name = newValue
                        updated = True
                        Return newValue
                    End If
                    Return s
                End If
                s = et.Parameter(BuiltInParameter.SYMBOL_FAMILY_NAME_PARAM).AsString()

                If Not s = newValue Then
                    ' Any other ElementType is renamed through its parameter. A failure is
                    ' swallowed and leaves updated as it was, and the current value is then
                    ' returned.
                    Try
                        et.Parameter(BuiltInParameter.SYMBOL_FAMILY_NAME_PARAM).Set(newValue)
                        updated = True
                    Catch ex As Exception

                    End Try


                End If
            End If
            Return et.Parameter(BuiltInParameter.SYMBOL_FAMILY_NAME_PARAM).AsString()

        End If
    End Function

    ''' <summary>
    ''' Returns Nothing for a Nothing family, otherwise the family's type ids copied into a new
    ''' list.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()> Public Function myGETFamilySymbolIds(fam As Family) As List(Of ElementId)

        If fam Is Nothing Then Return Nothing
        Return fam.GetFamilySymbolIds.ToList()

    End Function

    ''' <summary>
    ''' Matches type names without regard to case by lowering both sides, and returns the first
    ''' match or Nothing. Types are resolved through myGetElement with a Nothing document.
    ''' </summary>
    Public Function myGetFamilySymbolofName(fam As Family, name As String) As FamilySymbol


        name = name.ToLower()
        For Each id As ElementId In fam.GetFamilySymbolIds()
            Dim f As FamilySymbol = myGetElement(id, Nothing)
            If f.Name.ToLower() = name Then Return f
        Next
        Return Nothing
    End Function


    ''' <summary>
    ''' Resolves every type id of the family into a FamilySymbol. It returns Nothing for a Nothing
    ''' family and an empty list when the family has no types.
    ''' </summary>
    Public Function myGETFamilySymbols(fam As Family) As List(Of FamilySymbol)

        If fam Is Nothing Then Return Nothing
        Dim ids As ISet(Of ElementId) = fam.GetFamilySymbolIds()
        Dim symbols As New List(Of FamilySymbol)
        For Each id As ElementId In ids
            symbols.Add(myGetElement(id, Nothing))
        Next
        Return symbols

    End Function

    ''' <summary>
    ''' Copies the family's type ids into a new List that the caller owns.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()> Public Function Symbols(fam As Family) As List(Of ElementId)
        Dim ids As New List(Of ElementId)

        For Each id As ElementId In fam.GetFamilySymbolIds.ToList()
            ids.Add(id)
        Next
        Return ids
    End Function

    ''' <summary>
    ''' The list holds the instance's non-paint materials first, then its paint materials; the
    ''' Boolean argument of GetMaterialIds selects paint materials.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()> Public Function myGetMaterials(fi As FamilyInstance) As List(Of Material)
        If fi Is Nothing Then Return Nothing

        Dim materials As New List(Of Material)
        For Each mid As ElementId In fi.GetMaterialIds(False)
            materials.Add(myGetElement(mid, Nothing))
        Next
        For Each mid As ElementId In fi.GetMaterialIds(True)
            materials.Add(myGetElement(mid, Nothing))
        Next
        Return materials
    End Function

    ''' <summary>
    ''' Builds a flat box that lies in the view plane. The crop box minimum is projected with Z set
    ''' to 0, which puts it on the plane, and is then moved into model coordinates. Max is that
    ''' corner plus width along RightDirection and height along UpDirection. For example, with the
    ''' corner at (0,0,0), width 20, height 10, right (1,0,0) and up (0,0,1), Max is (20,0,10).
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()> Public Function getElevSectViewPlaneAsBoundingBox(v As ViewSection) As BoundingBoxXYZ
        If v Is Nothing Then Return Nothing
        Dim vmin As XYZ = v.CropBox.Transform.OfPoint(New XYZ(v.CropBox.Min.X, v.CropBox.Min.Y, 0))
        Dim width As Double = CropBoxWidth(v)
        Dim height As Double = CropBoxHeight(v)

        'get end corner
        Dim vmax As XYZ = vmin.Add(v.RightDirection.Multiply(width)).Add(v.UpDirection.Multiply(height))
        Return New BoundingBoxXYZ With {.Min = vmin, .Max = vmax}
    End Function

    <System.Runtime.CompilerServices.Extension()>
    public Function getElevSectViewAsBoundingBox(v as viewsection) as BoundingBoxXYZ
        if v is nothing then return nothing
        if v.CropBoxActive  = true Then
            Dim vmin As XYZ = v.CropBox.Transform.OfPoint(New XYZ(v.CropBox.Min.X, v.CropBox.Min.Y, 0))
            Dim width As Double = CropBoxWidth(v)
            Dim height As Double = CropBoxHeight(v)

            'get end corner
            Dim vmax As XYZ = vmin.Add(v.RightDirection.Multiply(width)).Add(v.UpDirection.Multiply(height))

            Dim viewdepth As Double = v.Parameter(BuiltInParameter.VIEWER_BOUND_OFFSET_FAR).AsDouble()
            ' ViewDirection points toward the viewer, so it is negated to reach into the model.
            ' With ViewDirection (0,-1,0), a depth of 15 and the plane corner (20,0,10), Max
            ' becomes (20,15,10).
            vmax = vmax.Add(v.ViewDirection.Negate().Multiply(viewdepth))
           
            Return New BoundingBoxXYZ() With {
                .Min = vmin,
                .Max = vmax
            }
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Two Nothing ranges count as equal, and exactly one Nothing counts as unequal. Otherwise the
    ''' method checks the level and the offset of each of the five view range planes and does not
    ''' stop at the first difference. Every mismatch is appended to log as a record with "{" between
    ''' fields, closed by "}".
    ''' </summary>
    Public Function myCompareViewRange(vr1 As PlanViewRange, vr2 As PlanViewRange, Optional ByRef log As String = "") As Boolean
        Dim isEqual As Boolean = True
        If vr1 Is Nothing And vr2 Is Nothing Then Return True
        If vr1 IsNot Nothing And vr2 IsNot Nothing Then
            Dim viewPlaneLevels = New List(Of PlanViewPlane)
            viewPlaneLevels.Add(PlanViewPlane.CutPlane)
            viewPlaneLevels.Add(PlanViewPlane.TopClipPlane)
            viewPlaneLevels.Add(PlanViewPlane.ViewDepthPlane)
            viewPlaneLevels.Add(PlanViewPlane.BottomClipPlane)
            viewPlaneLevels.Add(PlanViewPlane.UnderlayBottom)

            For Each viewPlaneLevel In viewPlaneLevels
                If vr1.GetLevelId(viewPlaneLevel).IntegerValue <> vr2.GetLevelId(viewPlaneLevel).IntegerValue Then
                    ' A level id that does not resolve to a Level is logged as "Unknown", so the
                    ' log line can still be built.
                    Dim vr1l As Level = myGetElement(vr1.GetLevelId(viewPlaneLevel), Nothing)
                    Dim vr2l As Level = myGetElement(vr2.GetLevelId(viewPlaneLevel), Nothing)
                    Dim l1 As String = "Unknown"
                    Dim l2 As String = "Unknown"
                    If Not vr1l Is Nothing Then l1 = vr1l.Name
                    If Not vr2l Is Nothing Then l2 = vr2l.Name

                    log = log & "Plan View Range Level{" & viewPlaneLevel.ToString & "{" & l1 & "{" & l2 & "}"
                    isEqual = False
                End If
                ' Offsets are compared within a tolerance of 1e-8 in internal units. The log shows
                ' them converted by unitsNativetoProj.
                If Not nearlyequals(vr1.GetOffset(viewPlaneLevel), vr2.GetOffset(viewPlaneLevel), 0.00000001) Then
                    log = log & "Plan View Range Offset{" & viewPlaneLevel.ToString & "{" & unitsNativetoProj(CStr(vr1.GetOffset(viewPlaneLevel)), Nothing, True, True, Nothing) & "{" & unitsNativetoProj(CStr(vr2.GetOffset(viewPlaneLevel)), Nothing, True, True, Nothing) & "}"
                    isEqual = False
                End If
            Next
            Return isEqual
        End If
        Return False

    End Function


    ''' <summary>
    ''' Membership is tested by element Id, not by object reference, so a different FamilyInstance
    ''' object for the same element still matches.
    ''' </summary>
    Public Function myContainsFamily(fl As List(Of FamilyInstance), fi As FamilyInstance) As Boolean
        If fl Is Nothing OrElse fi Is Nothing Then Return False
        For Each flfi As FamilyInstance In fl
            If flfi.Id.Equals(fi.Id) Then
                Return True
            End If
        Next
        Return False

    End Function


    ''' <summary>
    ''' Returns True when either the list or the face is Nothing. A list face counts as a match when
    ''' its horizontal edge from getHorizontalFaceEdge lies on f. The first match is returned
    ''' through matchedFace, and Nothing entries are skipped.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()> Public Function myFacesListContains(fl As List(Of Autodesk.Revit.DB.Face), f As Autodesk.Revit.DB.Face, Optional ByRef matchedFace As Autodesk.Revit.DB.Face = Nothing) As Boolean
        If fl Is Nothing OrElse f Is Nothing Then Return True
        For Each flf As Autodesk.Revit.DB.Face In fl
            If Not flf Is Nothing Then
                If isCurveOnFace(getHorizontalFaceEdge(flf), f, Nothing) Then
                    matchedFace = flf
                    Return True
                End If
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Finds nine anchor points around a box and returns them keyed by tagView.textOrigin. They are
    ''' numbered like a keypad: 1, 3, 7 and 9 are the bottom-left, bottom-right, top-left and
    ''' top-right corners, 5 is the center, and 2, 4, 6 and 8 are edge midpoints. pts(0) stays
    ''' empty. Corners are built from the Min and Max XY, so the box's plan diagonal is the
    ''' left-to-right edge. padX widens the corners along viewRight and padZ widens them vertically.
    ''' </summary>
    Public Function myGetOriginPoints(bb As BoundingBoxXYZ, viewRight As XYZ, Optional padX As Double = 0, Optional padZ As Double = 0) As SortedList(Of tagView.textOrigin, myBoundingboxOriginsandVectors)

        Dim list As New SortedList(Of tagView.textOrigin, myBoundingboxOriginsandVectors)
        Dim pts(9) As XYZ
        ' In the example below, pts(3) is (10,0,0) + (1,0,0) - (0,0,0.5) = (11,0,-0.5).
        pts(3) = New XYZ(bb.Max.X, bb.Max.Y, bb.Min.Z) + viewRight.Multiply(padX) - New XYZ(0, 0, padZ)
        Dim midpt As XYZ = (bb.Max + bb.Min) / 2
        Dim vertDir As XYZ = New XYZ(0, 0, 1)
        ' With Min (0,0,0), Max (10,0,4), viewRight (1,0,0), padX 1 and padZ 0.5, pts(1) is
        ' (-1,0,-0.5), pts(9) is (11,0,4.5) and pts(2) is (5,0,-0.5).
        pts(1) = bb.Min - viewRight.Multiply(padX) - vertDir.Multiply(padZ)
        pts(9) = bb.Max + viewRight.Multiply(padX) + vertDir.Multiply(padZ)
        pts(5) = midpt
        pts(7) = New XYZ(bb.Min.X, bb.Min.Y, bb.Max.Z) - viewRight.Multiply(padX) + vertDir.Multiply(padZ)
        pts(2) = (pts(1) + pts(3)) / 2
        pts(6) = (pts(3) + pts(9)) / 2
        pts(8) = (pts(7) + pts(9)) / 2
        pts(4) = (pts(7) + pts(1)) / 2

        ' Each corner entry's HorizontalDirection points toward the other corner on the same row,
        ' and its VerticalDirection toward the other corner in the same column. In the example,
        ' BottomLeft gets (1,0,0) and (0,0,1). MidptDirection always points at the center.
        Dim op As New myBoundingboxOriginsandVectors
        Dim o, h, v As Integer
        o = 1
        h = 3
        v = 7
        op.Origin = tagView.textOrigin.BottomLeft
        op.OriginPt = pts(o)
        op.HorizontalDirection = (pts(h) - pts(o)).Normalize
        op.VerticalDirection = (pts(v) - pts(o)).Normalize
        op.MidptDirection = (pts(5) - pts(o)).Normalize
        list.Add(op.Origin, op)

        op = New myBoundingboxOriginsandVectors
        o = 3
        h = 1
        v = 9
        op.Origin = tagView.textOrigin.BottomRight
        op.OriginPt = pts(o)
        op.HorizontalDirection = (pts(h) - pts(o)).Normalize
        op.VerticalDirection = (pts(v) - pts(o)).Normalize
        op.MidptDirection = (pts(5) - pts(o)).Normalize
        list.Add(op.Origin, op)

        op = New myBoundingboxOriginsandVectors
        o = 7
        h = 9
        v = 1
        op.Origin = tagView.textOrigin.TopLeft
        op.OriginPt = pts(o)
        op.HorizontalDirection = (pts(h) - pts(o)).Normalize
        op.VerticalDirection = (pts(v) - pts(o)).Normalize
        op.MidptDirection = (pts(5) - pts(o)).Normalize
        list.Add(op.Origin, op)

        op = New myBoundingboxOriginsandVectors
        o = 9
        h = 7
        v = 3
        op.Origin = tagView.textOrigin.TopRight
        op.OriginPt = pts(o)
        op.HorizontalDirection = (pts(h) - pts(o)).Normalize
        op.VerticalDirection = (pts(v) - pts(o)).Normalize
        op.MidptDirection = (pts(5) - pts(o)).Normalize
        list.Add(op.Origin, op)

        ' Center and middle entries have no sideways or vertical freedom on one axis, so that
        ' direction is a zero vector. Their h or v value of 0 is not used.
        op = New myBoundingboxOriginsandVectors
        o = 2
        h = 0
        v = 5
        op.Origin = tagView.textOrigin.BottomCenter
        op.OriginPt = pts(o)
        op.HorizontalDirection = New XYZ()
        op.VerticalDirection = (pts(v) - pts(o)).Normalize
        op.MidptDirection = (pts(5) - pts(o)).Normalize
        list.Add(op.Origin, op)

        op = New myBoundingboxOriginsandVectors
        o = 8
        h = 0
        v = 5
        op.Origin = tagView.textOrigin.TopCenter
        op.OriginPt = pts(o)
        op.HorizontalDirection = New XYZ()
        op.VerticalDirection = (pts(v) - pts(o)).Normalize
        op.MidptDirection = (pts(5) - pts(o)).Normalize
        list.Add(op.Origin, op)

        op = New myBoundingboxOriginsandVectors
        o = 4
        h = 5
        v = 0
        op.Origin = tagView.textOrigin.MiddleLeft
        op.OriginPt = pts(o)
        op.HorizontalDirection = (pts(h) - pts(o)).Normalize
        op.VerticalDirection = New XYZ()
        op.MidptDirection = (pts(5) - pts(o)).Normalize
        list.Add(op.Origin, op)

        op = New myBoundingboxOriginsandVectors
        o = 6
        h = 5
        v = 0
        op.Origin = tagView.textOrigin.MiddleRight
        op.OriginPt = pts(o)
        op.HorizontalDirection = (pts(h) - pts(o)).Normalize
        op.VerticalDirection = New XYZ()
        op.MidptDirection = (pts(5) - pts(o)).Normalize
        list.Add(op.Origin, op)


        op = New myBoundingboxOriginsandVectors
        o = 5
        h = 5
        v = 0
        op.Origin = tagView.textOrigin.MiddleCenter
        op.OriginPt = pts(o)
        op.HorizontalDirection = New XYZ()
        op.VerticalDirection = New XYZ()
        op.MidptDirection = New XYZ()
        ' Each textOrigin key is added only once. SortedList.Add would throw on a repeated key, so
        ' adding another entry means choosing a new key.
        list.Add(op.Origin, op)

        Return list
    End Function

#If False Then ' duplicate of ExtensionsModule.superSubFamily in ExtensionsElelment.vb (built there)
        Public Enum superSubFamily
            Unknown
            SuperFamily
            SuperSubFamily
            SubFamily
            NormalFamily
        End Enum
#End If

    ''' <summary>
    ''' Sorts an instance by two tests: whether it has subcomponents and whether
    ''' mySuperComponentFamilyID finds a parent. Subcomponents with no parent give SuperFamily, both
    ''' give SuperSubFamily, a parent only gives SubFamily, and neither gives NormalFamily. A
    ''' Nothing instance gives Unknown.
    ''' </summary>
    Public Function myIsSuperSubFamily(fi As FamilyInstance) As superSubFamily
        If fi Is Nothing Then Return superSubFamily.Unknown
        If Not fi.GetSubComponentIds() Is Nothing AndAlso fi.GetSubComponentIds().Count > 0 Then
            'has subcomponents
            If mySuperComponentFamilyID(fi) Is Nothing Then 'super component has no more supercomponents
                Return superSubFamily.SuperFamily
            Else
                Return superSubFamily.SuperSubFamily
            End If
        Else
            'no subcomponents
            If mySuperComponentFamilyID(fi) Is Nothing Then
                Return superSubFamily.NormalFamily
            Else
                Return superSubFamily.SubFamily
            End If
        End If
    End Function




End Module
