' Plain stand-in for the host API's sheets and what goes on them (ViewSheet, Viewport, ViewSet), elevation markers,
' phases (Phase, PhaseFilter, Document.Phases, Element.CreatedPhaseId) and the area/volume and sun settings, written
' from the plug-in's calls.
' A sheet owns its title block (a FamilyInstance of the title block type) and its viewports (OwnerViewId = the sheet).
' A viewport is hosted by its view (HostId = ViewId), so deleting either removes it; its box centre is its location.
' On the sheet a view is its paper outline (View.PaperBox: view coordinates over the scale) about the box centre.
Namespace Autodesk.Revit.DB

    Partial Public Class ViewSheet
        Public Shared Function Create(document As Document, titleBlockTypeId As ElementId) As ViewSheet
            Dim symbol As FamilySymbol = Nothing
            If titleBlockTypeId <> ElementId.InvalidElementId Then
                ' Any family type passes this check whatever its category, whereas the host API
                ' rejects a type that is not a title block type.
                symbol = TryCast(document.GetElement(titleBlockTypeId), FamilySymbol)
                If symbol Is Nothing Then Throw New ArgumentException("The id is not a title block type.")
            End If
            Dim s = ViewUtil.AddView(document, New ViewSheet(), ViewType.DrawingSheet, "Unnamed", ElementId.InvalidElementId)
            Dim n = 1
            While document.Elements.OfType(Of ViewSheet)().Any(Function(x) x.SheetNumber = n.ToString()) : n += 1 : End While
            s.SheetNumber = n.ToString()
            If symbol IsNot Nothing Then
                Dim tb = document.AddElement(New FamilyInstance() With {.ElementName = symbol.Name, .TypeId = symbol.Id, .OwnerViewIdValue = s.Id,
                                    .CategoryId = New ElementId(BuiltInCategory.OST_TitleBlocks), .LocationValue = New LocationPoint(XYZ.Zero, 0)})
                ' The sheet's size is the one its title block type gives; the title block spans it from its origin.
                Dim w = symbol.Parameter(BuiltInParameter.SHEET_WIDTH), h = symbol.Parameter(BuiltInParameter.SHEET_HEIGHT)
                If w IsNot Nothing AndAlso h IsNot Nothing Then
                    tb.SetParameter(BuiltInParameter.SHEET_WIDTH, StorageType.Double, w.AsDouble())
                    tb.SetParameter(BuiltInParameter.SHEET_HEIGHT, StorageType.Double, h.AsDouble())
                    tb.SaveBox({XYZ.Zero, New XYZ(w.AsDouble(), h.AsDouble(), 0)})
                End If
            End If
            Return s
        End Function

        ' Unique among the sheets.
        Public Property SheetNumber As String
            Get
                Return ParamOr(BuiltInParameter.SHEET_NUMBER, "")
            End Get
            Set(value As String)
                If String.IsNullOrEmpty(value) OrElse Doc.Elements.OfType(Of ViewSheet)().Any(Function(s) s IsNot Me AndAlso s.SheetNumber = value) Then
                    Throw New ArgumentException("The sheet number is empty or in use: " & value)
                End If
                SetParameter(BuiltInParameter.SHEET_NUMBER, StorageType.String, value)
            End Set
        End Property

        Private Function Viewports() As IEnumerable(Of Viewport)
            Return Doc.Elements.OfType(Of Viewport)().Where(Function(v) v.OwnerViewIdValue = Id)
        End Function

        Public Function GetAllViewports() As ICollection(Of ElementId)
            Return Viewports().Select(Function(v) v.Id).ToList()
        End Function

        Public Function GetAllPlacedViews() As ISet(Of ElementId)
            Return New HashSet(Of ElementId)(Viewports().Select(Function(v) v.ViewId))
        End Function

        ' The revisions of the sheet's revision clouds and those added to it (bag "revisions"), by sequence.
        Public Function GetAllRevisionIds() As IList(Of ElementId)
            Dim ids = IdList("revisions")
            For Each c In Doc.Elements.OfType(Of RevisionCloud)().Where(Function(x) x.OwnerViewIdValue = Id)
                Dim r = c.RevisionId
                If Not ids.Contains(r) Then ids.Add(r)
            Next
            Return ids.Select(Function(i) Doc.GetElement(i)).OfType(Of Revision)().OrderBy(Function(r) r.SequenceNumber).Select(Function(r) r.Id).ToList()
        End Function

        Public Function GetCurrentRevision() As ElementId
            Dim ids = GetAllRevisionIds()
            Return If(ids.Count = 0, ElementId.InvalidElementId, ids.Last())
        End Function
    End Class

    Partial Public Class Viewport
        ' A view goes on one sheet only (a legend on any number); sheets, schedules and templates go on none.
        Public Shared Function CanAddViewToSheet(document As Document, viewSheetId As ElementId, viewId As ElementId) As Boolean
            Dim sheet = TryCast(document.GetElement(viewSheetId), ViewSheet), view = TryCast(document.GetElement(viewId), View)
            Return Not (sheet Is Nothing OrElse view Is Nothing OrElse TypeOf view Is ViewSheet OrElse TypeOf view Is TableView OrElse view.IsTemplate OrElse
               (view.ViewType <> ViewType.Legend AndAlso document.Elements.OfType(Of Viewport)().Any(Function(v) v.ViewId = viewId)))
        End Function

        Public Shared Function Create(document As Document, viewSheetId As ElementId, viewId As ElementId, point As XYZ) As Viewport
            If Not CanAddViewToSheet(document, viewSheetId, viewId) Then Throw New ArgumentException("The view cannot be placed on the sheet.")
            Dim vp = document.AddElement(New Viewport() With {.OwnerViewIdValue = viewSheetId, .HostId = viewId, .LocationValue = New LocationPoint(point, 0),
                                         .CategoryId = New ElementId(BuiltInCategory.OST_Viewports)})
            Dim numbers = document.Elements.OfType(Of Viewport)().Where(Function(v) v.OwnerViewIdValue = viewSheetId).Select(Function(v) v.ParamValue(BuiltInParameter.VIEWPORT_DETAIL_NUMBER)).ToList()
            Dim n = 1
            While numbers.Contains(n.ToString()) : n += 1 : End While
            vp.SetParameter(BuiltInParameter.VIEWPORT_DETAIL_NUMBER, StorageType.String, n.ToString())
            vp.SetParameter(BuiltInParameter.VIEWPORT_ATTR_ORIENTATION_ON_SHEET, StorageType.Integer, 0)
            Return vp
        End Function

        Public ReadOnly Property ViewId As ElementId
            Get
                Return HostId
            End Get
        End Property

        Public ReadOnly Property SheetId As ElementId
            Get
                Return OwnerViewIdValue
            End Get
        End Property

        Private ReadOnly Property View As View
            Get
                Return TryCast(Doc.GetElement(HostId), View)
            End Get
        End Property

        Public Function GetBoxCenter() As XYZ
            Return DirectCast(LocationValue, LocationPoint).Point
        End Function

        Public Sub SetBoxCenter(newCenterPoint As XYZ)
            DirectCast(LocationValue, LocationPoint).Point = newCenterPoint
        End Sub

        ' VIEWPORT_ATTR_ORIENTATION_ON_SHEET, which every viewport has: none unless set.
        Friend Overrides Function BoundParameter(bip As BuiltInParameter) As Parameter
            If bip = BuiltInParameter.VIEWPORT_ATTR_ORIENTATION_ON_SHEET Then Return SetParameter(bip, StorageType.Integer, 0)
            Return MyBase.BoundParameter(bip)
        End Function

        Public Property Rotation As ViewportRotation
            Get
                Dim v = ParamValue(BuiltInParameter.VIEWPORT_ATTR_ORIENTATION_ON_SHEET)
                Return CType(If(TypeOf v Is Integer, CInt(v), 0), ViewportRotation)
            End Get
            Set(value As ViewportRotation)
                SetParameter(BuiltInParameter.VIEWPORT_ATTR_ORIENTATION_ON_SHEET, StorageType.Integer, CInt(value))
            End Set
        End Property

        ' Half width and height of the box on the sheet (turned by a quarter when rotated), and the paper box's centre.
        Private Sub Extent(ByRef halfW As Double, ByRef halfH As Double, ByRef centre As XYZ)
            Dim b = If(View Is Nothing, New Double() {0, 0, 0, 0}, View.PaperBox())
            halfW = (b(2) - b(0)) / 2 : halfH = (b(3) - b(1)) / 2
            centre = New XYZ((b(0) + b(2)) / 2, (b(1) + b(3)) / 2, 0)
            If Rotation <> ViewportRotation.None Then
                Dim t = halfW : halfW = halfH : halfH = t
            End If
        End Sub

        Public Function GetBoxOutline() As Outline
            Dim w, h As Double, c As XYZ = Nothing
            Extent(w, h, c)
            Dim p = GetBoxCenter()
            Return New Outline(New XYZ(p.X - w, p.Y - h, 0), New XYZ(p.X + w, p.Y + h, 0))
        End Function

        ' The title line: from the box's lower left corner by the label offset, as long as the label line.
        Public Function GetLabelOutline() As Outline
            Dim o = GetBoxOutline().MinimumPoint.Add(LabelOffset)
            Return New Outline(o, o.Add(New XYZ(LabelLineLength, 0, 0)))
        End Function

        Public Property LabelOffset As XYZ
            Get
                Return GetProp(Of XYZ)("labeloffset", XYZ.Zero)
            End Get
            Set(value As XYZ)
                SetProp("labeloffset", value)
            End Set
        End Property

        ' The box's width until it is set.
        Public Property LabelLineLength As Double
            Get
                Dim b = GetBoxOutline()
                Return GetProp(Of Double)("labellength", b.MaximumPoint.X - b.MinimumPoint.X)
            End Get
            Set(value As Double)
                If value <= 0 Then Throw New ArgumentOutOfRangeException(NameOf(value))
                SetProp("labellength", value)
            End Set
        End Property

        Public ReadOnly Property HasViewportTransforms As Boolean
            Get
                Return View IsNot Nothing AndAlso View.CanCrop
            End Get
        End Property

        ' View coordinates (see View.GetModelToProjectionTransforms) to the sheet: over the scale, turned with the
        ' viewport, about the box centre.
        Public Function GetProjectionToSheetTransform() As Transform
            Dim w, h As Double, c As XYZ = Nothing
            Extent(w, h, c)
            Dim s = 1.0 / View.Scale
            Dim bx = New XYZ(s, 0, 0), by = New XYZ(0, s, 0)
            If Rotation = ViewportRotation.Clockwise Then
                bx = New XYZ(0, -s, 0) : by = New XYZ(s, 0, 0)
            ElseIf Rotation = ViewportRotation.Counterclockwise Then
                bx = New XYZ(0, s, 0) : by = New XYZ(-s, 0, 0)
            End If
            Dim t As New Transform() With {.BasisX = bx, .BasisY = by, .BasisZ = New XYZ(0, 0, s)}
            t.Origin = GetBoxCenter().Subtract(t.OfVector(c.Multiply(View.Scale)))
            Return t
        End Function
    End Class

    Partial Public Class ViewSet
        Inherits ItemSet(Of View)

        Public Function ForwardIterator() As ViewSetIterator
            Return New ViewSetIterator(Items)
        End Function
    End Class

    ' An elevation marker holds up to four elevations (bag "view0".."view3"); each looks from the marker towards its
    ' side: 0 west (-X), 1 north (+Y), 2 east (+X), 3 south (-Y). The elevations are hosted by the marker.
    Partial Public Class ElevationMarker
        Public Shared Function CreateElevationMarker(document As Document, viewFamilyTypeId As ElementId, origin As XYZ, initialViewScale As Integer) As ElevationMarker
            ViewUtil.FamilyType(document, viewFamilyTypeId, ViewFamily.Elevation)
            Dim m = document.AddElement(New ElevationMarker() With {.TypeId = viewFamilyTypeId, .CategoryId = New ElementId(BuiltInCategory.OST_Elev),
                                                                   .LocationValue = New LocationPoint(origin, 0)})
            ' The scale is stored without a range check, whereas the host API throws for an
            ' initial view scale outside 1 to 24000.
            m.SetProp("scale", initialViewScale)
            Return m
        End Function

        Public ReadOnly Property MaximumViewCount As Integer
            Get
                Return 4
            End Get
        End Property

        Public Function GetViewId(index As Integer) As ElementId
            Dim id = GetProp(Of ElementId)("view" & index, ElementId.InvalidElementId)
            Return If(TypeOf Doc.GetElement(id) Is View, id, ElementId.InvalidElementId)
        End Function

        Public Function IsAvailableIndex(index As Integer) As Boolean
            Return index >= 0 AndAlso index < MaximumViewCount AndAlso GetViewId(index) = ElementId.InvalidElementId
        End Function

        Public ReadOnly Property CurrentViewCount As Integer
            Get
                Return Enumerable.Range(0, MaximumViewCount).Count(Function(i) Not IsAvailableIndex(i))
            End Get
        End Property

        Public ReadOnly Property HasElevations As Boolean
            Get
                Return CurrentViewCount > 0
            End Get
        End Property

        ' An elevation on the plan's level, named after the marker's type, at the marker's scale.
        Public Function CreateElevation(document As Document, viewPlanId As ElementId, index As Integer) As ViewSection
            Dim plan = TryCast(document.GetElement(viewPlanId), ViewPlan)
            If plan Is Nothing OrElse Not IsAvailableIndex(index) Then Throw New ArgumentException("The plan or the index is not valid.")
            Dim vft = TryCast(document.GetElement(TypeId), ViewFamilyType)
            Dim v = ViewUtil.AddView(document, New ViewSection() With {.LevelIdValue = plan.LevelIdValue, .HostId = Id}, ViewType.Elevation,
                                     ViewUtil.FreeName(document, If(vft Is Nothing, "Elevation", vft.Name), True), TypeId)
            Dim looks = {New XYZ(-1, 0, 0), XYZ.BasisY, XYZ.BasisX, New XYZ(0, -1, 0)}(index)
            v.Orient(DirectCast(LocationValue, LocationPoint).Point, XYZ.BasisZ.CrossProduct(looks.Negate()), XYZ.BasisZ, looks.Negate())
            v.Scale = GetProp(Of Integer)("scale", 100)
            v.CropBoxActive = True
            ' Cropped as the host crops a new elevation: around the model elements in front of it, in its frame.
            Dim toView = v.Frame.Inverse
            Dim seen = document.Elements.Where(Function(e) Not TypeOf e Is ElementType AndAlso e.Category IsNot Nothing AndAlso e.Category.CategoryType = CategoryType.Model).
                Select(Function(e) e.BoundingBox(Nothing)).Where(Function(b) b IsNot Nothing).
                SelectMany(Function(b) From x In {b.Min.X, b.Max.X} From y In {b.Min.Y, b.Max.Y} From z In {b.Min.Z, b.Max.Z} Select toView.OfPoint(New XYZ(x, y, z))).
                Where(Function(p) p.Z < 0).ToList()
            If seen.Count > 0 Then
                v.SetProp("crop.min", New XYZ(seen.Min(Function(p) p.X), seen.Min(Function(p) p.Y), seen.Min(Function(p) p.Z)))
                v.SetProp("crop.max", New XYZ(seen.Max(Function(p) p.X), seen.Max(Function(p) p.Y), 0))
            End If
            SetProp("view" & index, v.Id)
            Return v
        End Function
    End Class

    ' ---- phases ----

    Partial Public Class Document
        ' The document's phases in the order of their ids.
        Public ReadOnly Property Phases As IList(Of Phase)
            Get
                ' This stub gives a list of Phase, whereas the host API's Document.Phases gives a
                ' PhaseArray.
                Return Elements.OfType(Of Phase)().ToList()
            End Get
        End Property
    End Class

    Partial Public Class Element
        ' PHASE_CREATED.
        Public Property CreatedPhaseId As ElementId
            Get
                Return If(TryCast(ParamValue(BuiltInParameter.PHASE_CREATED), ElementId), ElementId.InvalidElementId)
            End Get
            Set(value As ElementId)
                If Not TypeOf Doc.GetElement(value) Is Phase Then Throw New ArgumentException("The id is not a phase.")
                SetParameter(BuiltInParameter.PHASE_CREATED, StorageType.ElementId, value)
            End Set
        End Property
    End Class

    ' How a phase filter shows elements of each phase status (bag "status.<status>").
    Partial Public Class PhaseFilter
        Public Function GetPhaseStatusPresentation(status As ElementOnPhaseStatus) As PhaseStatusPresentation
            Return CType(GetProp(Of Integer)("status." & status.ToString(), CInt(PhaseStatusPresentation.ShowByCategory)), PhaseStatusPresentation)
        End Function
    End Class

    ' ---- settings elements ----

    ' One per document, added when first asked for.
    Partial Public Class AreaVolumeSettings
        Public Shared Function GetAreaVolumeSettings(document As Document) As AreaVolumeSettings
            Return If(document.Elements.OfType(Of AreaVolumeSettings)().FirstOrDefault(), document.AddElement(New AreaVolumeSettings()))
        End Function

        Public Property ComputeVolumes As Boolean
            Get
                Return GetProp(Of Boolean)("computevolumes", False)
            End Get
            Set(value As Boolean)
                SetProp("computevolumes", value)
            End Set
        End Property
    End Class

    ' A view's sun: its angles, times (bag texts, round-trip format), kind and interval as the bag keeps them.
    Partial Public Class SunAndShadowSettings
        Public Property Altitude As Double
            Get
                Return GetProp(Of Double)("altitude", 0.0)
            End Get
            Set(value As Double)
                SetProp("altitude", value)
            End Set
        End Property

        Public Property Azimuth As Double
            Get
                Return GetProp(Of Double)("azimuth", 0.0)
            End Get
            Set(value As Double)
                SetProp("azimuth", value)
            End Set
        End Property

        Public Property StartDateAndTime As Date
            Get
                Return Time("start")
            End Get
            Set(value As Date)
                SetProp("start", value.ToString("o", CultureInfo.InvariantCulture))
            End Set
        End Property

        Public Property EndDateAndTime As Date
            Get
                Return Time("end")
            End Get
            Set(value As Date)
                SetProp("end", value.ToString("o", CultureInfo.InvariantCulture))
            End Set
        End Property

        Private Function Time(key As String) As Date
            Dim t = GetProp(Of String)(key, Nothing)
            Return If(t Is Nothing, Date.MinValue, Date.Parse(t, CultureInfo.InvariantCulture, DateTimeStyles.RoundtripKind))
        End Function

        Public Property RelativeToView As Boolean
            Get
                Return GetProp(Of Boolean)("relativetoview", False)
            End Get
            Set(value As Boolean)
                SetProp("relativetoview", value)
            End Set
        End Property

        ''' <summary>
        ''' The kind is stored as a plain integer here, whereas the host API types this property as
        ''' the SunAndShadowType enumeration.
        ''' </summary>
        Public Property SunAndShadowType As Integer
            Get
                Return GetProp(Of Integer)("type", 0)
            End Get
            Set(value As Integer)
                SetProp("type", value)
            End Set
        End Property

        ''' <summary>
        ''' The interval is a plain integer in this stub, whereas the host API types it as the
        ''' SunStudyTimeInterval enumeration.
        ''' </summary>
        Public Property TimeInterval As Integer
            Get
                Return GetProp(Of Integer)("interval", 0)
            End Get
            Set(value As Integer)
                SetProp("interval", value)
            End Set
        End Property
    End Class

End Namespace
