' Plain stand-in for the host API's views (View and its plan, section, 3D and drafting kinds, ViewFamilyType,
' PlanViewRange, ViewOrientation3D, ViewCropRegionShapeManager, ReferenceableViewUtils) and the open views of the
' user interface (UIView), written from the plug-in's calls.
' A view keeps all its settings in what the model file saves (so Save/Open and rollback keep them):
'   parameters  VIEW_TEMPLATE, VIEWER_CROP_REGION(_VISIBLE), VIEW_DETAIL_LEVEL, VIEW_PHASE, VIEW_SCALE, -1005094 ...
'   bag         viewtype (name), origin/right/up/viewdir (its frame), crop.min/crop.max (crop box in that frame),
'               cropshape (points of a non-rectangular crop), template, filters, fvis.<id>, ovr.f|c|e.<id>
'               (overrides), hidden, hiddencats, temp.hidden, primary (of a dependent view), viewrange ...
' A view's frame: origin, right = X, up = Y, view direction = Z (towards the viewer); a plan looks down Z.
' What only draws (zoom, rendering) is kept where the callers read it back, or does nothing.

Namespace Autodesk.Revit.DB

    Partial Public Class View

        ' ---- kind, name, template ----

        Public ReadOnly Property ViewType As ViewType
            Get
                Dim t As ViewType
                If [Enum].TryParse(GetProp(Of String)("viewtype", ""), t) Then Return t
                If TypeOf Me Is ViewSheet Then Return ViewType.DrawingSheet
                If TypeOf Me Is ViewSchedule Then Return ViewType.Schedule
                If TypeOf Me Is View3D Then Return ViewType.ThreeD
                If TypeOf Me Is ImageView Then Return ViewType.Rendering
                If TypeOf Me Is ViewDrafting Then Return ViewType.DraftingView
                If TypeOf Me Is ViewPlan Then Return ViewType.FloorPlan
                If TypeOf Me Is ViewSection Then Return ViewType.Section
                Return ViewType.Undefined
            End Get
        End Property

        Public ReadOnly Property Title As String
            Get
                Return ViewType.ToString() & ": " & Name
            End Get
        End Property

        Public ReadOnly Property IsTemplate As Boolean
            Get
                Return GetProp(Of Boolean)("template", False)
            End Get
        End Property

        Public Property ViewTemplateId As ElementId
            Get
                Return ParamOr(BuiltInParameter.VIEW_TEMPLATE, ElementId.InvalidElementId)
            End Get
            Set(value As ElementId)
                If value <> ElementId.InvalidElementId AndAlso Not (TypeOf Doc.GetElement(value) Is View AndAlso DirectCast(Doc.GetElement(value), View).IsTemplate) Then
                    Throw New ArgumentException("The id is not a view template.")
                End If
                SetParameter(BuiltInParameter.VIEW_TEMPLATE, StorageType.ElementId, value)
            End Set
        End Property

        Public ReadOnly Property CanBePrinted As Boolean
            Get
                Return Not IsTemplate AndAlso Not {ViewType.Undefined, ViewType.Internal, ViewType.ProjectBrowser}.Contains(ViewType)
            End Get
        End Property

        Public Property Scale As Integer
            Get
                Return ParamOr(BuiltInParameter.VIEW_SCALE, 1)
            End Get
            Set(value As Integer)
                If value < 1 Then Throw New ArgumentOutOfRangeException(NameOf(value))
                SetParameter(BuiltInParameter.VIEW_SCALE, StorageType.Integer, value)
            End Set
        End Property

        Public Property DetailLevel As ViewDetailLevel
            Get
                Return CType(ParamOr(BuiltInParameter.VIEW_DETAIL_LEVEL, 0), ViewDetailLevel)
            End Get
            Set(value As ViewDetailLevel)
                SetParameter(BuiltInParameter.VIEW_DETAIL_LEVEL, StorageType.Integer, CInt(value))
            End Set
        End Property

        Public Property DisplayStyle As DisplayStyle
            Get
                Return CType(GetProp(Of Integer)("displaystyle", 0), DisplayStyle)
            End Get
            Set(value As DisplayStyle)
                SetProp("displaystyle", CInt(value))
            End Set
        End Property

        Public ReadOnly Property GenLevel As Level
            Get
                Return TryCast(Doc.GetElement(LevelIdValue), Level)
            End Get
        End Property

        Public Property SketchPlane As SketchPlane
            Get
                Return TryCast(Doc.GetElement(GetProp(Of ElementId)("sketchplane", ElementId.InvalidElementId)), SketchPlane)
            End Get
            Set(value As SketchPlane)
                SetProp("sketchplane", If(value Is Nothing, Nothing, value.Id))
            End Set
        End Property

        Public Property AreAnnotationCategoriesHidden As Boolean
            Get
                Return GetProp(Of Boolean)("annotationhidden", False)
            End Get
            Set(value As Boolean)
                SetProp("annotationhidden", value)
            End Set
        End Property

        Public Property ShadowIntensity As Integer
            Get
                Return GetProp(Of Integer)("shadowintensity", 0)
            End Get
            Set(value As Integer)
                SetProp("shadowintensity", value)
            End Set
        End Property

        Public Property SunlightIntensity As Integer
            Get
                Return GetProp(Of Integer)("sunlightintensity", 0)
            End Get
            Set(value As Integer)
                SetProp("sunlightintensity", value)
            End Set
        End Property

        ' The view's sun settings element (bag "sun"), Nothing when it has none.
        Public ReadOnly Property SunAndShadowSettings As SunAndShadowSettings
            Get
                Return TryCast(Doc.GetElement(GetProp(Of ElementId)("sun", ElementId.InvalidElementId)), SunAndShadowSettings)
            End Get
        End Property

        ' ---- frame and crop box ----

        Public ReadOnly Property Origin As XYZ
            Get
                Return GetProp(Of XYZ)("origin", XYZ.Zero)
            End Get
        End Property

        Public ReadOnly Property ViewDirection As XYZ
            Get
                Return GetProp(Of XYZ)("viewdir", XYZ.BasisZ)
            End Get
        End Property

        Public ReadOnly Property UpDirection As XYZ
            Get
                Return GetProp(Of XYZ)("up", XYZ.BasisY)
            End Get
        End Property

        Public ReadOnly Property RightDirection As XYZ
            Get
                Return GetProp(Of XYZ)("right", UpDirection.CrossProduct(ViewDirection))
            End Get
        End Property

        Friend Sub Orient(origin As XYZ, right As XYZ, up As XYZ, viewDirection As XYZ)
            SetProp("origin", origin) : SetProp("right", right.Normalize())
            SetProp("up", up.Normalize()) : SetProp("viewdir", viewDirection.Normalize())
        End Sub

        ' A view moved or turned (with its elevation marker or its crop region) takes its frame along; its crop stays about
        ' the frame, and a crop shape goes with it.
        Friend Overrides Sub TransformBy(t As Transform)
            Orient(t.OfPoint(Origin), t.OfVector(RightDirection), t.OfVector(UpDirection), t.OfVector(ViewDirection))
            Dim shape = GetProp(Of String)("cropshape", Nothing)
            If shape IsNot Nothing Then SetProp("cropshape", ModelFile.PointsText(ModelFile.Points(shape).Select(AddressOf t.OfPoint)))
            MyBase.TransformBy(t)
        End Sub

        ' View coordinates (right, up, view direction about the origin) to model coordinates.
        Friend ReadOnly Property Frame As Transform
            Get
                Return New Transform() With {.Origin = Origin, .BasisX = RightDirection, .BasisY = UpDirection, .BasisZ = ViewDirection}
            End Get
        End Property

        Public Property CropBox As BoundingBoxXYZ
            Get
                Return New BoundingBoxXYZ() With {.Min = GetProp(Of XYZ)("crop.min", XYZ.Zero), .Max = GetProp(Of XYZ)("crop.max", XYZ.Zero),
                                                  .Transform = Frame, .Enabled = CropBoxActive}
            End Get
            ' Min and Max in the view's frame; a transform with the view's axes moves its origin, one with other axes is
            ' ignored (the host turns no view by its crop box).
            Set(value As BoundingBoxXYZ)
                Dim t = value.Transform
                If t IsNot Nothing AndAlso t.BasisX.IsAlmostEqualTo(RightDirection) AndAlso t.BasisY.IsAlmostEqualTo(UpDirection) Then Orient(t.Origin, RightDirection, UpDirection, ViewDirection)
                SetProp("crop.min", value.Min) : SetProp("crop.max", value.Max)
                SetProp("cropshape", Nothing)
            End Set
        End Property

        Public Property CropBoxActive As Boolean
            Get
                Return ParamOr(BuiltInParameter.VIEWER_CROP_REGION, 0) <> 0
            End Get
            Set(value As Boolean)
                SetParameter(BuiltInParameter.VIEWER_CROP_REGION, StorageType.Integer, If(value, 1, 0))
            End Set
        End Property

        Public Property CropBoxVisible As Boolean
            Get
                Return ParamOr(BuiltInParameter.VIEWER_CROP_REGION_VISIBLE, 0) <> 0
            End Get
            Set(value As Boolean)
                SetParameter(BuiltInParameter.VIEWER_CROP_REGION_VISIBLE, StorageType.Integer, If(value, 1, 0))
            End Set
        End Property

        ' Plans, sections, elevations, details and 3D views have a crop region.
        Friend ReadOnly Property CanCrop As Boolean
            Get
                Return {ViewType.FloorPlan, ViewType.CeilingPlan, ViewType.AreaPlan, ViewType.EngineeringPlan, ViewType.Section,
                        ViewType.Elevation, ViewType.Detail, ViewType.ThreeD}.Contains(ViewType)
            End Get
        End Property

        Public Function GetCropRegionShapeManager() As ViewCropRegionShapeManager
            Return New ViewCropRegionShapeManager(Me)
        End Function

        Public Shared Function GetCropRegionShapeManagerForReferenceCallout(document As Document, referenceCalloutId As ElementId) As ViewCropRegionShapeManager
            Dim e = document.GetElement(referenceCalloutId)
            If e Is Nothing OrElse e.GetProp("refview") Is Nothing Then Throw New ArgumentException("The id is not a reference callout.")
            Return New ViewCropRegionShapeManager(e)
        End Function

        ' The view on paper: its crop region (or, uncropped, its own elements) in view coordinates over the scale;
        ' a sheet spans its title block (SHEET_WIDTH/SHEET_HEIGHT) or its elements.
        Friend Function PaperBox() As Double()
            Dim s = If(TypeOf Me Is ViewSheet, 1, Scale)
            If CanCrop AndAlso (Not TypeOf Me Is View3D OrElse CropBoxActive) Then
                Dim mn = GetProp(Of XYZ)("crop.min", XYZ.Zero), mx = GetProp(Of XYZ)("crop.max", XYZ.Zero)
                Return {mn.X / s, mn.Y / s, mx.X / s, mx.Y / s}
            End If
            Dim inv = Frame.Inverse
            Dim pts As New List(Of XYZ)
            For Each e In Doc.Elements.Where(Function(x) x.OwnerViewIdValue = Id)
                If TypeOf Me Is ViewSheet AndAlso e.CategoryId = New ElementId(BuiltInCategory.OST_TitleBlocks) Then
                    Dim w = e.Parameter(BuiltInParameter.SHEET_WIDTH), h = e.Parameter(BuiltInParameter.SHEET_HEIGHT)
                    If w IsNot Nothing AndAlso h IsNot Nothing Then Return {0, 0, w.AsDouble(), h.AsDouble()}
                End If
                Dim bb = e.BoundingBox(Me)
                If bb IsNot Nothing Then pts.Add(inv.OfPoint(bb.Min)) : pts.Add(inv.OfPoint(bb.Max))
            Next
            If pts.Count = 0 Then Return {0, 0, 0, 0}
            Return {pts.Min(Function(p) p.X) / s, pts.Min(Function(p) p.Y) / s, pts.Max(Function(p) p.X) / s, pts.Max(Function(p) p.Y) / s}
        End Function

        Public ReadOnly Property Outline As BoundingBoxUV
            Get
                Dim b = PaperBox()
                Return New BoundingBoxUV(b(0), b(1), b(2), b(3))
            End Get
        End Property

        ' Model to view coordinates, one transform for the whole view.
        Public Function GetModelToProjectionTransforms() As IList(Of TransformWithBoundary)
            Return New List(Of TransformWithBoundary) From {New TransformWithBoundary(Frame.Inverse)}
        End Function

        ' ---- dependent views, callouts, duplicates ----

        Public Function GetPrimaryViewId() As ElementId
            Dim p = GetProp(Of ElementId)("primary", ElementId.InvalidElementId)
            Return If(Doc.GetElement(p) Is Nothing, ElementId.InvalidElementId, p)
        End Function

        Public Function GetDependentViewIds() As ICollection(Of ElementId)
            Return Doc.Elements.Where(Function(e) TypeOf e Is View AndAlso Id.Equals(e.GetProp("primary"))).Select(Function(e) e.Id).ToList()
        End Function

        Public Function GetReferenceCallouts() As IList(Of ElementId)
            Return Doc.Elements.Where(Function(e) e.OwnerViewIdValue = Id AndAlso e.GetProp("refview") IsNot Nothing).Select(Function(e) e.Id).ToList()
        End Function

        Public Function CanViewBeDuplicated(duplicateOption As ViewDuplicateOption) As Boolean
            If {ViewType.Undefined, ViewType.Internal, ViewType.ProjectBrowser, ViewType.DrawingSheet}.Contains(ViewType) Then Return False
            If duplicateOption <> ViewDuplicateOption.AsDependent Then Return True
            Return Not IsTemplate AndAlso GetPrimaryViewId() = ElementId.InvalidElementId AndAlso CanCrop AndAlso ViewType <> ViewType.ThreeD
        End Function

        ' A copy with the view's settings and crop region under a new name; WithDetailing copies the view's own elements too,
        ' and a dependent copy names this view as its primary.
        Public Function Duplicate(duplicateOption As ViewDuplicateOption) As ElementId
            If Not CanViewBeDuplicated(duplicateOption) Then Throw New InvalidOperationException("The view cannot be duplicated this way.")
            Dim c = DirectCast(CopyOf(Me, Doc), View)
            c.HostId = ElementId.InvalidElementId
            c.SetProp("primary", If(duplicateOption = ViewDuplicateOption.AsDependent, Id, Nothing))
            c.ElementName = ViewUtil.FreeName(Doc, Name & If(duplicateOption = ViewDuplicateOption.AsDependent, " - Dependent", " Copy"), True)
            For Each e In Doc.Elements.Where(Function(x) x.OwnerViewIdValue = Id AndAlso (duplicateOption = ViewDuplicateOption.WithDetailing OrElse x.CroppedView IsNot Nothing)).ToList()
                CopyOf(e, Doc).OwnerViewIdValue = c.Id
            Next
            Return c.Id
        End Function

        ' ---- templates ----

        Public Function GetTemplateParameterIds() As IList(Of ElementId)
            Return Params.Select(Function(p) p.Id).ToList()
        End Function

        Public Function GetNonControlledTemplateParameterIds() As IList(Of ElementId)
            Return IdList("noncontrolled")
        End Function

        Public Sub SetNonControlledTemplateParameterIds(newSet As ICollection(Of ElementId))
            SetProp("noncontrolled", New List(Of ElementId)(newSet))
        End Sub

        ' ---- filters and overrides ----

        Public Function GetFilters() As ICollection(Of ElementId)
            Return IdList("filters")
        End Function

        Public Sub AddFilter(filterElementId As ElementId)
            If Not TypeOf Doc.GetElement(filterElementId) Is FilterElement Then Throw New ArgumentException("The id is not a filter.")
            Dim l = IdList("filters")
            If Not l.Contains(filterElementId) Then l.Add(filterElementId)
            SetProp("filters", l)
        End Sub

        Public Sub RemoveFilter(filterElementId As ElementId)
            Dim l = IdList("filters")
            l.Remove(filterElementId)
            SetProp("filters", If(l.Count = 0, Nothing, l))
            SetProp("fvis." & filterElementId.ToString(), Nothing)
            SetProp("ovr.f." & filterElementId.ToString(), Nothing)
        End Sub

        Private Sub NeedFilter(filterElementId As ElementId)
            If Not IdList("filters").Contains(filterElementId) Then Throw New ArgumentException("The filter is not applied to the view.")
        End Sub

        Public Function GetFilterVisibility(filterElementId As ElementId) As Boolean
            NeedFilter(filterElementId)
            Return GetProp(Of Boolean)("fvis." & filterElementId.ToString(), True)
        End Function

        Public Sub SetFilterVisibility(filterElementId As ElementId, visibility As Boolean)
            NeedFilter(filterElementId)
            SetProp("fvis." & filterElementId.ToString(), visibility)
        End Sub

        Public Function GetFilterOverrides(filterElementId As ElementId) As OverrideGraphicSettings
            NeedFilter(filterElementId)
            Return OverridesAt("ovr.f.", filterElementId)
        End Function

        Public Sub SetFilterOverrides(filterElementId As ElementId, overrideGraphicSettings As OverrideGraphicSettings)
            NeedFilter(filterElementId)
            SetOverrides("ovr.f.", filterElementId, overrideGraphicSettings)
        End Sub

        Public Function GetCategoryOverrides(categoryId As ElementId) As OverrideGraphicSettings
            Return OverridesAt("ovr.c.", categoryId)
        End Function

        Public Sub SetCategoryOverrides(categoryId As ElementId, overrideGraphicSettings As OverrideGraphicSettings)
            If Not IsCategoryOverridable(categoryId) Then Throw New ArgumentException("The category cannot be overridden in this view.")
            SetOverrides("ovr.c.", categoryId, overrideGraphicSettings)
        End Sub

        Public Function IsCategoryOverridable(categoryId As ElementId) As Boolean
            Return Doc.Settings.Categories.ById(categoryId) IsNot Nothing
        End Function

        Public Function GetElementOverrides(elementId As ElementId) As OverrideGraphicSettings
            Return OverridesAt("ovr.e.", elementId)
        End Function

        Public Sub SetElementOverrides(elementId As ElementId, overrideGraphicSettings As OverrideGraphicSettings)
            If Doc.GetElement(elementId) Is Nothing Then Throw New ArgumentException("The element is not in the document.")
            SetOverrides("ovr.e.", elementId, overrideGraphicSettings)
        End Sub

        Private Function OverridesAt(prefix As String, id As ElementId) As OverrideGraphicSettings
            Return New OverrideGraphicSettings(GetProp(Of String)(prefix & id.ToString(), ""))
        End Function

        Private Sub SetOverrides(prefix As String, id As ElementId, ogs As OverrideGraphicSettings)
            Dim t = ogs.Text
            SetProp(prefix & id.ToString(), If(t = "", Nothing, t))
        End Sub

        ' ---- hiding (bag "hidden", which Element.IsHidden and the view's collector read) ----

        Public Sub HideElements(elementIds As ICollection(Of ElementId))
            Dim l = IdList("hidden")
            For Each i In elementIds
                Dim e = Doc.GetElement(i)
                If e IsNot Nothing AndAlso e.CanBeHidden(Me) AndAlso Not l.Contains(i) Then l.Add(i)
            Next
            SetProp("hidden", If(l.Count = 0, Nothing, l))
        End Sub

        Public Sub UnhideElements(elementIds As ICollection(Of ElementId))
            Dim l = IdList("hidden")
            l.RemoveAll(Function(i) elementIds.Contains(i))
            SetProp("hidden", If(l.Count = 0, Nothing, l))
        End Sub

        ' Categories hidden in the view (bag "hiddencats"); Category.Visible(view) is the other side of it.
        Public Sub SetCategoryHidden(categoryId As ElementId, hide As Boolean)
            If Not CanCategoryBeHidden(categoryId) Then Throw New ArgumentException("The category cannot be hidden in this view.")
            Dim l = IdList("hiddencats")
            l.Remove(categoryId)
            If hide Then l.Add(categoryId)
            SetProp("hiddencats", If(l.Count = 0, Nothing, l))
        End Sub

        Friend Function CategoryHidden(categoryId As ElementId) As Boolean
            Return IdList("hiddencats").Contains(categoryId)
        End Function

        Public Function CanCategoryBeHidden(categoryId As ElementId) As Boolean
            Return Doc.Settings.Categories.ById(categoryId) IsNot Nothing
        End Function

        ' Shown in the view: what the view's collector holds, less hidden categories, elements hidden for the moment
        ' and those that a filter with visibility off catches.
        Friend Function Displays(e As Element) As Boolean
            If Not Shows(e) OrElse CategoryHidden(e.CategoryId) OrElse IdList("temp.hidden").Contains(e.Id) Then Return False
            For Each fid In IdList("filters")
                If Not GetProp(Of Boolean)("fvis." & fid.ToString(), True) Then
                    Dim f = TryCast(Doc.GetElement(fid), FilterElement)
                    If f IsNot Nothing AndAlso f.Catches(e) Then Return False
                End If
            Next
            Return True
        End Function

        ' ---- temporary modes (hide/isolate: bag "temp.hidden"; reveal hidden: "temp.reveal") ----

        Private Function Hideable() As IEnumerable(Of Element)
            Return Doc.Elements.Where(Function(e) Shows(e) AndAlso e.CanBeHidden(Me)).ToList()
        End Function

        Private Sub TempHide(ids As IEnumerable(Of ElementId))
            Dim l = IdList("temp.hidden")
            l.AddRange(ids.Where(Function(i) Not l.Contains(i)))
            SetProp("temp.hidden", If(l.Count = 0, Nothing, l))
        End Sub

        Public Sub HideElementsTemporary(elementIds As ICollection(Of ElementId))
            TempHide(elementIds)
        End Sub

        Public Sub IsolateElementsTemporary(elementIds As ICollection(Of ElementId))
            TempHide(Hideable().Where(Function(e) Not elementIds.Contains(e.Id)).Select(Function(e) e.Id))
        End Sub

        Public Sub IsolateCategoriesTemporary(categoryIds As ICollection(Of ElementId))
            TempHide(Hideable().Where(Function(e) Not categoryIds.Contains(e.CategoryId)).Select(Function(e) e.Id))
        End Sub

        Public ReadOnly Property IsTemporaryHideIsolateActive As Boolean
            Get
                Return IdList("temp.hidden").Count > 0
            End Get
        End Property

        Public Function IsInTemporaryViewMode(mode As TemporaryViewMode) As Boolean
            Select Case mode
                Case TemporaryViewMode.TemporaryHideIsolate : Return IsTemporaryHideIsolateActive
                Case TemporaryViewMode.RevealHiddenElements : Return GetProp(Of Boolean)("temp.reveal", False)
            End Select
            Return False
        End Function

        Public Sub DisableTemporaryViewMode(mode As TemporaryViewMode)
            Select Case mode
                Case TemporaryViewMode.TemporaryHideIsolate : SetProp("temp.hidden", Nothing)
                Case TemporaryViewMode.RevealHiddenElements : SetProp("temp.reveal", Nothing)
            End Select
        End Sub

        ' Showing the work plane only draws it: nothing to do here.
        Public Sub ShowActiveWorkPlane()
        End Sub

        Public Sub EnableRevealHiddenMode()
            SetProp("temp.reveal", True)
        End Sub

        Public Sub ConvertTemporaryHideIsolateToPermanent()
            HideElements(IdList("temp.hidden"))
            SetProp("temp.hidden", Nothing)
        End Sub

        ' Temporary view properties from a template (bag "temp.template"); an invalid id uses the view's own.
        Public Function EnableTemporaryViewPropertiesMode(templateId As ElementId) As Boolean
            SetProp("temp.template", templateId)
            Return True
        End Function

        ' ---- worksets (bag "ws.<id>": a WorksetVisibility) ----

        Public Sub SetWorksetVisibility(worksetId As WorksetId, visible As WorksetVisibility)
            SetProp("ws." & worksetId.IntegerValue.ToString(), CInt(visible))
        End Sub

        Public Function IsWorksetVisible(worksetId As WorksetId) As Boolean
            Return GetProp(Of Integer)("ws." & worksetId.IntegerValue.ToString(), CInt(WorksetVisibility.Visible)) <> CInt(WorksetVisibility.Hidden)
        End Function

        ' ---- display settings (bag strings, see Graphics.vb) ----

        Public Function GetViewDisplayModel() As ViewDisplayModel
            Return New ViewDisplayModel() With {.Values = SettingsText.Decode(GetProp(Of String)("displaymodel", ""))}
        End Function

        Public Sub SetViewDisplayModel(viewDisplayModel As ViewDisplayModel)
            SetProp("displaymodel", SettingsText.Encode(viewDisplayModel.Values))
        End Sub

        Public Function GetSketchyLines() As ViewDisplaySketchyLines
            Return New ViewDisplaySketchyLines() With {.Values = SettingsText.Decode(GetProp(Of String)("sketchylines", ""))}
        End Function

        Public Sub SetSketchyLines(sketchyLines As ViewDisplaySketchyLines)
            SetProp("sketchylines", SettingsText.Encode(sketchyLines.Values))
        End Sub

        Public Function GetDepthCueing() As ViewDisplayDepthCueing
            Return New ViewDisplayDepthCueing() With {.Values = SettingsText.Decode(GetProp(Of String)("depthcueing", "")),
                                                      .Valid = ViewType = ViewType.Section OrElse ViewType = ViewType.Elevation}
        End Function

        Public Function GetBackground() As ViewDisplayBackground
            Return New ViewDisplayBackground() With {.Values = SettingsText.Decode(GetProp(Of String)("background", "")), .Valid = TypeOf Me Is View3D}
        End Function

        Public Sub SetBackground(background As ViewDisplayBackground)
            If Not TypeOf Me Is View3D OrElse Not background.IsValidObject Then Throw New InvalidOperationException("Only 3D views have a background.")
            SetProp("background", SettingsText.Encode(background.Values))
        End Sub

        ' ---- helpers ----

        ' A crop parameter that the plug-in names by its host number alone (Area Crop sets it with the crop box): kept as set.
        Private Const CropByNumber As BuiltInParameter = CType(-1005094, BuiltInParameter)

        ' The view's properties as built-in parameters, and what the plug-in reads about where it is placed.
        Friend Overrides Function BoundParameter(bip As BuiltInParameter) As Parameter
            Select Case bip
                Case BuiltInParameter.VIEW_TEMPLATE
                    Return MakeBound(bip, StorageType.ElementId, Function() ViewTemplateId, Function(v) SetTo(Sub() ViewTemplateId = DirectCast(v, ElementId)))
                Case BuiltInParameter.VIEW_NAME
                    Return MakeBound(bip, StorageType.String, Function() Name, Function(v) SetTo(Sub() Name = CStr(v)))
                Case BuiltInParameter.SHEET_NAME
                    If Not TypeOf Me Is ViewSheet Then Exit Select
                    Return MakeBound(bip, StorageType.String, Function() Name, Function(v) SetTo(Sub() Name = CStr(v)))
                Case BuiltInParameter.VIEW_DETAIL_LEVEL
                    Return MakeBound(bip, StorageType.Integer, Function() CInt(DetailLevel), Function(v) SetTo(Sub() DetailLevel = CType(v, ViewDetailLevel)))
                Case BuiltInParameter.VIEWER_CROP_REGION, BuiltInParameter.VIEWER_CROP_REGION_VISIBLE, BuiltInParameter.VIEWER_ANNOTATION_CROP_ACTIVE, CropByNumber
                    If Not CanCrop Then Exit Select
                    Return MakeBound(bip, StorageType.Integer, Function() ParamOr(bip, 0), Function(v) SetTo(Sub() SetParameter(bip, StorageType.Integer, v)))
                Case BuiltInParameter.VIEW_PHASE, BuiltInParameter.VIEWER_PHASE_FILTER, BuiltInParameter.VIEWER_VOLUME_OF_INTEREST_CROP
                    If Not CanCrop Then Exit Select
                    Return MakeBound(bip, StorageType.ElementId, Function() ParamOr(bip, ElementId.InvalidElementId), Function(v) SetTo(Sub() SetParameter(bip, StorageType.ElementId, v)))
                Case BuiltInParameter.VIEW_DESCRIPTION
                    Return MakeBound(bip, StorageType.String, Function() ParamOr(bip, ""), Function(v) SetTo(Sub() SetParameter(bip, StorageType.String, v)))
                Case BuiltInParameter.VIEWER_BOUND_OFFSET_FAR
                    If ViewType <> ViewType.Section AndAlso ViewType <> ViewType.Elevation AndAlso ViewType <> ViewType.Detail Then Exit Select
                    Return MakeBound(bip, StorageType.Double, Function() ParamOr(bip, 0.0), Function(v) SetTo(Sub() SetParameter(bip, StorageType.Double, v)))
                Case BuiltInParameter.PLAN_VIEW_LEVEL
                    If Not TypeOf Me Is ViewPlan Then Exit Select
                    Return MakeBound(bip, StorageType.String, Function() If(GenLevel Is Nothing, "", GenLevel.Name), Nothing)
                Case BuiltInParameter.VIEWER_SHEET_NUMBER, BuiltInParameter.VIEWPORT_SHEET_NUMBER
                    Return MakeBound(bip, StorageType.String, Function() ViewUtil.SheetNumberOf(Me), Nothing)
                Case BuiltInParameter.VIEWER_SHEET_NAME
                    If TypeOf Me Is ViewSheet Then Exit Select
                    Return MakeBound(bip, StorageType.String, Function() ViewUtil.SheetNameOf(Me), Nothing)
            End Select
            Return MyBase.BoundParameter(bip)
        End Function

        Private Shared Function SetTo(action As Action) As Boolean
            action()
            Return True
        End Function
    End Class

    ' Creation, copying and naming of views.
    Friend Module ViewUtil
        ' A free view name: the base itself, or (when taken, or always) the base and the first free number.
        Friend Function FreeName(doc As Document, base As String, always As Boolean) As String
            Dim taken = New HashSet(Of String)(doc.Elements.OfType(Of View)().Select(Function(v) v.Name))
            If Not always AndAlso Not taken.Contains(base) Then Return base
            Dim n = 1
            While taken.Contains(base & " " & n) : n += 1 : End While
            Return base & " " & n
        End Function

        ' Adds a new view with the settings every view of its kind starts with.
        Friend Function AddView(Of T As View)(doc As Document, v As T, type As ViewType, name As String, typeId As ElementId) As T
            v.ElementName = name
            v.TypeId = typeId
            v.CategoryId = New ElementId(If(type = ViewType.DrawingSheet, BuiltInCategory.OST_Sheets, BuiltInCategory.OST_Views))
            doc.AddElement(v)
            v.SetProp("viewtype", type.ToString())
            v.SetParameter(BuiltInParameter.VIEW_TEMPLATE, StorageType.ElementId, ElementId.InvalidElementId)
            If type <> ViewType.DrawingSheet Then v.Scale = If(type = ViewType.Schedule, 1, 100)
            If v.CanCrop Then
                v.CropBoxActive = False
                v.CropBoxVisible = False
                If TypeOf v Is ViewPlan Then doc.AddElement(New Element() With {.CategoryId = New ElementId(BuiltInCategory.OST_Views), .OwnerViewIdValue = v.Id})
                Dim phases = doc.Phases
                v.SetParameter(BuiltInParameter.VIEW_PHASE, StorageType.ElementId, If(phases.Count = 0, ElementId.InvalidElementId, phases.Last().Id))
            End If
            Return v
        End Function

        Friend Function FamilyType(doc As Document, id As ElementId, ParamArray families As ViewFamily()) As ViewFamilyType
            Dim t = TryCast(doc.GetElement(id), ViewFamilyType)
            If t Is Nothing OrElse Not families.Contains(t.ViewFamily) Then Throw New ArgumentException("The id is not a view family type of the right kind.")
            Return t
        End Function

        ' Number of the sheet that the view is placed on, "---" when it is on none.
        Friend Function SheetNumberOf(v As View) As String
            For Each vp In v.Doc.Elements.OfType(Of Viewport)()
                If vp.HostId = v.Id Then
                    Dim s = TryCast(v.Doc.GetElement(vp.OwnerViewIdValue), ViewSheet)
                    If s IsNot Nothing Then Return s.SheetNumber
                End If
            Next
            Return "---"
        End Function

        ' Name of the sheet that the view is placed on, empty when it is on none.
        Friend Function SheetNameOf(v As View) As String
            Dim s = v.Doc.Elements.OfType(Of Viewport)().Where(Function(vp) vp.HostId = v.Id).Select(Function(vp) TryCast(v.Doc.GetElement(vp.OwnerViewIdValue), ViewSheet)).FirstOrDefault(Function(x) x IsNot Nothing)
            Return If(s Is Nothing, "", s.Name)
        End Function

    End Module

    ' ---- the kinds of views ----

    Partial Public Class ViewFamilyType
        Public ReadOnly Property ViewFamily As ViewFamily
            Get
                Dim f As ViewFamily
                Return If([Enum].TryParse(GetProp(Of String)("viewfamily", ""), f), f, ViewFamily.Invalid)
            End Get
        End Property

        ' The template of the type's new views, which the host gives every view type: none unless set.
        Friend Overrides Function BoundParameter(bip As BuiltInParameter) As Parameter
            If bip = BuiltInParameter.DEFAULT_VIEW_TEMPLATE Then Return SetParameter(bip, StorageType.ElementId, ElementId.InvalidElementId)
            Return MyBase.BoundParameter(bip)
        End Function
    End Class

    Partial Public Class ViewPlan
        Public Shared Function Create(document As Document, viewFamilyTypeId As ElementId, levelId As ElementId) As ViewPlan
            Dim vft = ViewUtil.FamilyType(document, viewFamilyTypeId, ViewFamily.FloorPlan, ViewFamily.CeilingPlan, ViewFamily.StructuralPlan, ViewFamily.AreaPlan)
            Dim level = TryCast(document.GetElement(levelId), Level)
            If level Is Nothing Then Throw New ArgumentException("The id is not a level.")
            Dim type = If(vft.ViewFamily = ViewFamily.CeilingPlan, ViewType.CeilingPlan, If(vft.ViewFamily = ViewFamily.StructuralPlan, ViewType.EngineeringPlan,
                          If(vft.ViewFamily = ViewFamily.AreaPlan, ViewType.AreaPlan, ViewType.FloorPlan)))
            Dim v As New ViewPlan() With {.LevelIdValue = levelId}
            Return ViewUtil.AddView(document, v, type, ViewUtil.FreeName(document, level.Name, False), viewFamilyTypeId)
        End Function

        ' An area plan of the area scheme (bag "areascheme") on the level.
        Public Shared Function CreateAreaPlan(document As Document, areaSchemeId As ElementId, levelId As ElementId) As ViewPlan
            Dim level = TryCast(document.GetElement(levelId), Level)
            If level Is Nothing OrElse Not TypeOf document.GetElement(areaSchemeId) Is AreaScheme Then Throw New ArgumentException("The ids are not an area scheme and a level.")
            Dim v = ViewUtil.AddView(document, New ViewPlan() With {.LevelIdValue = levelId}, ViewType.AreaPlan, ViewUtil.FreeName(document, level.Name, False), ElementId.InvalidElementId)
            v.SetProp("areascheme", areaSchemeId)
            Return v
        End Function

        ' Bag "viewrange"; planes without a level of their own are measured from the view's level.
        Public Function GetViewRange() As PlanViewRange
            Return New PlanViewRange() With {.Values = SettingsText.Decode(GetProp(Of String)("viewrange", "")), .Level = LevelIdValue}
        End Function

        Public Sub SetViewRange(newViewRange As PlanViewRange)
            If CheckPlanViewRangeValidity(newViewRange).Count > 0 Then Throw New ArgumentException("The view range is not valid.")
            SetProp("viewrange", SettingsText.Encode(newViewRange.Values))
        End Sub

        ' Top above cut above bottom above view depth; planes on no level are unlimited and pass.
        Public Function CheckPlanViewRangeValidity(viewRange As PlanViewRange) As IList(Of PlanViewRangeError)
            Dim at = Function(p As PlanViewPlane) As Double?
                         Dim l = TryCast(Doc.GetElement(viewRange.GetLevelId(p)), Level)
                         Return If(l Is Nothing, CType(Nothing, Double?), l.Elevation + viewRange.GetOffset(p))
                     End Function
            Dim below = Function(a As PlanViewPlane, b As PlanViewPlane) at(a).HasValue AndAlso at(b).HasValue AndAlso at(a).Value > at(b).Value + XYZ.Tolerance
            Dim errors As New List(Of PlanViewRangeError)
            If below(PlanViewPlane.CutPlane, PlanViewPlane.TopClipPlane) Then errors.Add(PlanViewRangeError.CutAboveTop)
            If below(PlanViewPlane.BottomClipPlane, PlanViewPlane.CutPlane) Then errors.Add(PlanViewRangeError.BottomAboveCut)
            If below(PlanViewPlane.ViewDepthPlane, PlanViewPlane.BottomClipPlane) Then errors.Add(PlanViewRangeError.DepthAboveBottom)
            Return errors
        End Function

        Public ReadOnly Property AreaScheme As AreaScheme
            Get
                Return TryCast(Doc.GetElement(GetProp(Of ElementId)("areascheme", ElementId.InvalidElementId)), AreaScheme)
            End Get
        End Property
    End Class

    Partial Public Class PlanViewRange
        Friend Values As New Dictionary(Of String, Object)(StringComparer.Ordinal)
        Friend Level As ElementId = ElementId.InvalidElementId

        Public Function GetOffset(plane As PlanViewPlane) As Double
            Return SettingsText.Value(Values, "o." & plane.ToString(), 0.0)
        End Function

        Public Sub SetOffset(plane As PlanViewPlane, offset As Double)
            Values("o." & plane.ToString()) = offset
        End Sub

        Public Function GetLevelId(plane As PlanViewPlane) As ElementId
            Return SettingsText.Value(Values, "l." & plane.ToString(), Level)
        End Function

        Public Sub SetLevelId(plane As PlanViewPlane, levelId As ElementId)
            Values("l." & plane.ToString()) = levelId
        End Sub
    End Class

    Partial Public Class ViewSection
        Public Shared Function CreateSection(document As Document, viewFamilyTypeId As ElementId, sectionBox As BoundingBoxXYZ) As ViewSection
            Dim vft = ViewUtil.FamilyType(document, viewFamilyTypeId, ViewFamily.Section)
            Return Boxed(document, vft, sectionBox, ViewType.Section)
        End Function

        Public Shared Function CreateDetail(document As Document, viewFamilyTypeId As ElementId, sectionBox As BoundingBoxXYZ) As ViewSection
            Dim vft = ViewUtil.FamilyType(document, viewFamilyTypeId, ViewFamily.Section, ViewFamily.Elevation)
            Return Boxed(document, vft, sectionBox, ViewType.Detail)
        End Function

        ' A cropped section of the box: its frame is the box's transform, its far clip the box's depth.
        Private Shared Function Boxed(document As Document, vft As ViewFamilyType, box As BoundingBoxXYZ, type As ViewType) As ViewSection
            Dim v = ViewUtil.AddView(document, New ViewSection(), type, ViewUtil.FreeName(document, vft.Name, True), vft.Id)
            Dim t = If(box.Transform, Transform.Identity)
            v.Orient(t.Origin, t.BasisX, t.BasisY, t.BasisZ)
            v.CropBox = box
            v.CropBoxActive = True
            v.SetParameter(BuiltInParameter.VIEWER_BOUND_OFFSET_FAR, StorageType.Double, box.Max.Z - box.Min.Z)
            Return v
        End Function

        ' A callout of the parent view over the rectangle p1-p2: a view of the parent's kind, frame and scale, hosted by it.
        Public Shared Function CreateCallout(document As Document, parentViewId As ElementId, viewFamilyTypeId As ElementId, point1 As XYZ, point2 As XYZ) As View
            Dim parent = TryCast(document.GetElement(parentViewId), View)
            If parent Is Nothing OrElse Not parent.CanCrop OrElse TypeOf parent Is View3D Then Throw New ArgumentException("The parent view cannot have callouts.")
            Dim vft = TryCast(document.GetElement(viewFamilyTypeId), ViewFamilyType)
            If vft Is Nothing Then Throw New ArgumentException("The id is not a view family type.")
            Dim v As View
            If TypeOf parent Is ViewPlan Then
                v = ViewUtil.AddView(document, New ViewPlan() With {.LevelIdValue = parent.LevelIdValue}, parent.ViewType, ViewUtil.FreeName(document, vft.Name, True), vft.Id)
            Else
                v = ViewUtil.AddView(document, New ViewSection(), parent.ViewType, ViewUtil.FreeName(document, vft.Name, True), vft.Id)
            End If
            v.Scale = parent.Scale
            v.HostId = parentViewId
            CalloutBox(v, parent, point1, point2)
            v.CropBoxActive = True
            Return v
        End Function

        ' A callout in the parent view that refers to another view (bag "refview"); it has no view of its own.
        Public Shared Sub CreateReferenceCallout(document As Document, parentViewId As ElementId, viewIdToReference As ElementId, point1 As XYZ, point2 As XYZ)
            Dim parent = TryCast(document.GetElement(parentViewId), View)
            If parent Is Nothing OrElse Not TypeOf document.GetElement(viewIdToReference) Is View Then Throw New ArgumentException("The ids are not views.")
            Dim e As New Element() With {.CategoryId = New ElementId(BuiltInCategory.OST_ReferenceViewer), .OwnerViewIdValue = parentViewId}
            document.AddElement(e)
            e.SetProp("refview", viewIdToReference)
            CalloutBox(e, parent, point1, point2)
        End Sub

        ' The rectangle of two model points in the parent's frame, as crop box (and, for an element, its bounding box).
        Private Shared Sub CalloutBox(e As Element, parent As View, p1 As XYZ, p2 As XYZ)
            Dim inv = parent.Frame.Inverse
            Dim a = inv.OfPoint(p1), b = inv.OfPoint(p2)
            Dim pm = parent.GetProp(Of XYZ)("crop.min", XYZ.Zero), px = parent.GetProp(Of XYZ)("crop.max", XYZ.Zero)
            e.SetProp("crop.min", New XYZ(Math.Min(a.X, b.X), Math.Min(a.Y, b.Y), pm.Z))
            e.SetProp("crop.max", New XYZ(Math.Max(a.X, b.X), Math.Max(a.Y, b.Y), px.Z))
            If TypeOf e Is View Then
                DirectCast(e, View).Orient(parent.Origin, parent.RightDirection, parent.UpDirection, parent.ViewDirection)
            Else
                e.SetProp("parentview", parent.Id)
                e.SaveBox({p1, p2})
            End If
        End Sub
    End Class

    Partial Public Class ViewDrafting
        Public Shared Function Create(document As Document, viewFamilyTypeId As ElementId) As ViewDrafting
            Dim vft = ViewUtil.FamilyType(document, viewFamilyTypeId, ViewFamily.Drafting)
            Return ViewUtil.AddView(document, New ViewDrafting(), ViewType.DraftingView, ViewUtil.FreeName(document, vft.Name, True), vft.Id)
        End Function
    End Class

    ' A 3D view's frame is its eye (origin), up direction and the direction it looks in (the reverse of ViewDirection).
    Partial Public Class View3D
        Public Shared Function CreateIsometric(document As Document, viewFamilyTypeId As ElementId) As View3D
            Dim vft = ViewUtil.FamilyType(document, viewFamilyTypeId, ViewFamily.ThreeDimensional)
            Dim v = ViewUtil.AddView(document, New View3D(), ViewType.ThreeD, ViewUtil.FreeName(document, vft.Name, True), vft.Id)
            Dim forward = New XYZ(-1, 1, -1).Normalize()
            v.SetOrientation(New ViewOrientation3D(XYZ.Zero, XYZ.BasisZ.Subtract(forward.Multiply(forward.Z)).Normalize(), forward))
            Return v
        End Function

        Public Shared Function CreatePerspective(document As Document, viewFamilyTypeId As ElementId) As View3D
            Dim v = CreateIsometric(document, viewFamilyTypeId)
            v.ToggleToPerspective()
            Return v
        End Function

        Public Function GetOrientation() As ViewOrientation3D
            Return New ViewOrientation3D(Origin, UpDirection, ViewDirection.Negate())
        End Function

        Public Sub SetOrientation(newViewOrientation3D As ViewOrientation3D)
            Dim o = newViewOrientation3D, back = o.ForwardDirection.Negate()
            Orient(o.EyePosition, o.UpDirection.CrossProduct(back), o.UpDirection, back)
        End Sub

        Public ReadOnly Property IsPerspective As Boolean
            Get
                Return GetProp(Of Boolean)("perspective", False)
            End Get
        End Property

        Public Sub ToggleToPerspective()
            If IsPerspective Then Throw New InvalidOperationException("The view is already a perspective view.")
            SetProp("perspective", True)
        End Sub

        Public Property IsSectionBoxActive As Boolean
            Get
                Return GetProp(Of Boolean)("sectionbox", False)
            End Get
            Set(value As Boolean)
                SetProp("sectionbox", value)
            End Set
        End Property

        ' Bag "sbox.min/max" in the frame "sbox.o/x/y/z".
        Public Function GetSectionBox() As BoundingBoxXYZ
            Return New BoundingBoxXYZ() With {.Min = GetProp(Of XYZ)("sbox.min", XYZ.Zero), .Max = GetProp(Of XYZ)("sbox.max", XYZ.Zero), .Enabled = IsSectionBoxActive,
                .Transform = New Transform() With {.Origin = GetProp(Of XYZ)("sbox.o", XYZ.Zero), .BasisX = GetProp(Of XYZ)("sbox.x", XYZ.BasisX),
                                                   .BasisY = GetProp(Of XYZ)("sbox.y", XYZ.BasisY), .BasisZ = GetProp(Of XYZ)("sbox.z", XYZ.BasisZ)}}
        End Function

        Public Sub SetSectionBox(boundingBoxXYZ As BoundingBoxXYZ)
            Dim t = If(boundingBoxXYZ.Transform, Transform.Identity)
            SetProp("sbox.min", boundingBoxXYZ.Min) : SetProp("sbox.max", boundingBoxXYZ.Max)
            SetProp("sbox.o", t.Origin) : SetProp("sbox.x", t.BasisX) : SetProp("sbox.y", t.BasisY) : SetProp("sbox.z", t.BasisZ)
            IsSectionBoxActive = True
        End Sub

        ' Rendering has no meaning here.
        Public Function GetRenderingSettings() As Object
            Return Nothing
        End Function

        Public Sub SetRenderingSettings(settings As Object)
        End Sub
    End Class

    Partial Public Class ViewOrientation3D
        Public ReadOnly Property EyePosition As XYZ
        Public ReadOnly Property UpDirection As XYZ
        Public ReadOnly Property ForwardDirection As XYZ

        Public Sub New(eyePosition As XYZ, upDirection As XYZ, forwardDirection As XYZ)
            If Math.Abs(upDirection.Normalize().DotProduct(forwardDirection.Normalize())) > 0.000001 Then Throw New ArgumentException("Up and forward directions must be perpendicular.")
            Me.EyePosition = eyePosition
            Me.UpDirection = upDirection.Normalize()
            Me.ForwardDirection = forwardDirection.Normalize()
        End Sub
    End Class

    ' The crop region of a view (or of a reference callout, in its parent's frame): the rectangle of the crop box, or the
    ' shape set on it (bag "cropshape": its corner points); annotation crop offsets in bag "anno.*".
    Partial Public Class ViewCropRegionShapeManager
        Private ReadOnly owner As Element

        Friend Sub New(owner As Element)
            Me.owner = owner
        End Sub

        Private ReadOnly Property View As View
            Get
                Return TryCast(owner, View)
            End Get
        End Property

        Private ReadOnly Property Frame As Transform
            Get
                If View IsNot Nothing Then Return View.Frame
                Dim p = TryCast(owner.Doc.GetElement(owner.GetProp(Of ElementId)("parentview", ElementId.InvalidElementId)), View)
                Return If(p Is Nothing, Transform.Identity, p.Frame)
            End Get
        End Property

        Public ReadOnly Property IsValidObject As Boolean
            Get
                Return owner.IsValidObject
            End Get
        End Property

        Private Function Corners(grow As Boolean) As List(Of XYZ)
            Dim mn = owner.GetProp(Of XYZ)("crop.min", XYZ.Zero), mx = owner.GetProp(Of XYZ)("crop.max", XYZ.Zero)
            If grow Then
                mn = New XYZ(mn.X - LeftAnnotationCropOffset, mn.Y - BottomAnnotationCropOffset, 0)
                mx = New XYZ(mx.X + RightAnnotationCropOffset, mx.Y + TopAnnotationCropOffset, 0)
            End If
            Dim f = Frame
            Return {New XYZ(mn.X, mn.Y, 0), New XYZ(mx.X, mn.Y, 0), New XYZ(mx.X, mx.Y, 0), New XYZ(mn.X, mx.Y, 0)}.Select(AddressOf f.OfPoint).ToList()
        End Function

        ' No crop region for views that cannot be cropped.
        Public Function GetCropShape() As IList(Of CurveLoop)
            Dim l As New List(Of CurveLoop)
            If View IsNot Nothing AndAlso Not View.CanCrop Then Return l
            Dim shape = owner.GetProp(Of String)("cropshape", Nothing)
            l.Add(CurveLoop.Polygon(If(shape Is Nothing, Corners(False), ModelFile.Points(shape))))
            Return l
        End Function

        Public Function GetAnnotationCropShape() As CurveLoop
            If Not CanHaveAnnotationCrop Then Return Nothing
            Return CurveLoop.Polygon(Corners(True))
        End Function

        ' The shape's corners are kept, and the crop box takes its extents.
        Public Sub SetCropShape(boundary As CurveLoop)
            If Not IsCropRegionShapeValid(boundary) Then Throw New ArgumentException("The crop shape is not valid.")
            Dim pts = boundary.Curves.Select(Function(c) c.GetEndPoint(0)).ToList()
            Dim inv = Frame.Inverse
            Dim loc = pts.Select(AddressOf inv.OfPoint).ToList()
            Dim mn = owner.GetProp(Of XYZ)("crop.min", XYZ.Zero), mx = owner.GetProp(Of XYZ)("crop.max", XYZ.Zero)
            owner.SetProp("crop.min", New XYZ(loc.Min(Function(p) p.X), loc.Min(Function(p) p.Y), mn.Z))
            owner.SetProp("crop.max", New XYZ(loc.Max(Function(p) p.X), loc.Max(Function(p) p.Y), mx.Z))
            owner.SetProp("cropshape", If(pts.Count = 4 AndAlso IsRectangle(loc), Nothing, ModelFile.PointsText(pts)))
        End Sub

        Private Shared Function IsRectangle(loc As List(Of XYZ)) As Boolean
            For i = 0 To 3
                Dim a = loc(i), b = loc((i + 1) Mod 4)
                If Math.Abs(a.X - b.X) > XYZ.Tolerance AndAlso Math.Abs(a.Y - b.Y) > XYZ.Tolerance Then Return False
            Next
            Return True
        End Function

        Public Sub RemoveCropRegionShape()
            owner.SetProp("cropshape", Nothing)
        End Sub

        ' At least three lines, end to end and closed, in one plane across the view direction.
        Public Function IsCropRegionShapeValid(boundary As CurveLoop) As Boolean
            Dim cs = boundary.Curves
            If cs.Count < 3 OrElse Not cs.All(Function(c) TypeOf c Is Line) Then Return False
            Dim inv = Frame.Inverse
            Dim z = inv.OfPoint(cs(0).GetEndPoint(0)).Z
            For i = 0 To cs.Count - 1
                If Not cs(i).GetEndPoint(1).IsAlmostEqualTo(cs((i + 1) Mod cs.Count).GetEndPoint(0), 0.0001) Then Return False
                If Math.Abs(inv.OfPoint(cs(i).GetEndPoint(1)).Z - z) > 0.0001 Then Return False
            Next
            Return True
        End Function

        ' Any shape for plans, sections, elevations, details and callouts; a rectangle for 3D views.
        Public ReadOnly Property CanHaveShape As Boolean
            Get
                Return View Is Nothing OrElse CanHaveAnnotationCrop
            End Get
        End Property

        Public ReadOnly Property CanHaveAnnotationCrop As Boolean
            Get
                Return View IsNot Nothing AndAlso View.CanCrop AndAlso Not TypeOf View Is View3D
            End Get
        End Property

        Private Function Offset(key As String) As Double
            Return owner.GetProp(Of Double)("anno." & key, 0.0)
        End Function

        Private Sub SetOffset(key As String, value As Double)
            If Not CanHaveAnnotationCrop Then Throw New InvalidOperationException("The view has no annotation crop.")
            If value < 0 Then Throw New ArgumentOutOfRangeException(NameOf(value))
            owner.SetProp("anno." & key, value)
        End Sub

        Public Property LeftAnnotationCropOffset As Double
            Get
                Return Offset("left")
            End Get
            Set(value As Double)
                SetOffset("left", value)
            End Set
        End Property

        Public Property RightAnnotationCropOffset As Double
            Get
                Return Offset("right")
            End Get
            Set(value As Double)
                SetOffset("right", value)
            End Set
        End Property

        Public Property TopAnnotationCropOffset As Double
            Get
                Return Offset("top")
            End Get
            Set(value As Double)
                SetOffset("top", value)
            End Set
        End Property

        Public Property BottomAnnotationCropOffset As Double
            Get
                Return Offset("bottom")
            End Get
            Set(value As Double)
                SetOffset("bottom", value)
            End Set
        End Property
    End Class

    Partial Public NotInheritable Class ReferenceableViewUtils
        Public Shared Function GetReferencedViewId(document As Document, referenceId As ElementId) As ElementId
            Dim e = document.GetElement(referenceId)
            Return If(e Is Nothing, ElementId.InvalidElementId, e.GetProp(Of ElementId)("refview", ElementId.InvalidElementId))
        End Function
    End Class

End Namespace

Namespace Autodesk.Revit.UI

    ' An open view of a document. The open views are the document's bag "openviews" (ids) and its active view; the
    ' zoom of each is kept in the document's bag "zoom.<id>" as its two corners.
    Partial Public Class UIView
        Private ReadOnly doc As DB.Document
        Public ReadOnly Property ViewId As DB.ElementId

        Friend Sub New(doc As DB.Document, viewId As DB.ElementId)
            Me.doc = doc
            Me.ViewId = viewId
        End Sub

        Friend Shared Function OpenViewIds(doc As DB.Document) As List(Of DB.ElementId)
            Dim l = New List(Of DB.ElementId)(If(TryCast(doc.GetProp("openviews"), IEnumerable(Of DB.ElementId)), New List(Of DB.ElementId)))
            If doc.ActiveViewId <> DB.ElementId.InvalidElementId AndAlso Not l.Contains(doc.ActiveViewId) Then l.Insert(0, doc.ActiveViewId)
            Return l.Where(Function(i) TypeOf doc.GetElement(i) Is DB.View).ToList()
        End Function

        ' Opens the view (as activating it does).
        Friend Shared Sub Open(doc As DB.Document, viewId As DB.ElementId)
            Dim l = OpenViewIds(doc)
            If Not l.Contains(viewId) Then l.Add(viewId)
            doc.SetProp("openviews", l)
        End Sub

        ' The last open view of a document stays open; closing the active view activates another one.
        Public Function Close() As Boolean
            Dim l = OpenViewIds(doc)
            If l.Count <= 1 Then Throw New InvalidOperationException("The last open view cannot be closed.")
            l.Remove(ViewId)
            doc.SetProp("openviews", l)
            If doc.ActiveViewId = ViewId Then doc.ActiveViewId = l(0)
            Return True
        End Function

        Public Sub ZoomAndCenterRectangle(viewCorner1 As DB.XYZ, viewCorner2 As DB.XYZ)
            doc.SetProp("zoom." & ViewId.ToString(), DB.ModelFile.PointsText({viewCorner1, viewCorner2}))
        End Sub

        ' Fits the elements that the view shows.
        Public Sub ZoomToFit()
            Dim v = TryCast(doc.GetElement(ViewId), DB.View)
            Dim boxes = doc.Elements.Where(Function(e) v.Displays(e)).Select(Function(e) e.BoundingBox(v)).Where(Function(b) b IsNot Nothing).ToList()
            If boxes.Count = 0 Then Return
            ZoomAndCenterRectangle(New DB.XYZ(boxes.Min(Function(b) b.Min.X), boxes.Min(Function(b) b.Min.Y), boxes.Min(Function(b) b.Min.Z)),
                                   New DB.XYZ(boxes.Max(Function(b) b.Max.X), boxes.Max(Function(b) b.Max.Y), boxes.Max(Function(b) b.Max.Z)))
        End Sub

        Public Function GetZoomCorners() As IList(Of DB.XYZ)
            Dim t = TryCast(doc.GetProp("zoom." & ViewId.ToString()), String)
            If t Is Nothing Then ZoomToFit() : t = TryCast(doc.GetProp("zoom." & ViewId.ToString()), String)
            Return If(t Is Nothing, New List(Of DB.XYZ) From {DB.XYZ.Zero, DB.XYZ.Zero}, DB.ModelFile.Points(t))
        End Function
    End Class

End Namespace
