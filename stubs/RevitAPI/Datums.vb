' Plain stand-in for the host API's datums (DatumPlane, Level, Grid), written from the plug-in's calls.
' A datum's model curve is its location curve; what a view changes is kept in the bag under keys ending in
' "." & view id: "viewcurve" (a curve as in Rooms.vb), "extent0"/"extent1" (DatumExtentType), "bubble0"/"bubble1".
Namespace Autodesk.Revit.DB

    Partial Public Class DatumPlane
        Private Shared Function Key(name As String, view As View) As String
            Return name & "." & view.Id.ToString()
        End Function

        Private Shared Function EndKey(name As String, datumEnd As DatumEnds, view As View) As String
            Return Key(name & CInt(datumEnd), view)
        End Function

        ' The view's own curve where the datum has one there and it is asked for, else the model curve.
        Public Function GetCurvesInView(extentType As DatumExtentType, view As View) As IList(Of Curve)
            Dim own = GetProp(Of String)(Key("viewcurve", view), Nothing)
            If extentType = DatumExtentType.ViewSpecific AndAlso own IsNot Nothing Then Return New List(Of Curve) From {ModelFile.ParseCurve(own)}
            Dim lc = TryCast(LocationValue, LocationCurve)
            Return If(lc Is Nothing, New List(Of Curve), New List(Of Curve) From {lc.Curve})
        End Function

        Public Sub SetCurveInView(extentType As DatumExtentType, view As View, curve As Curve)
            If extentType = DatumExtentType.ViewSpecific Then
                SetProp(Key("viewcurve", view), ModelFile.CurveText(curve))
            Else
                LocationValue = New LocationCurve(curve)
            End If
        End Sub

        Public Function GetDatumExtentTypeInView(datumEnd As DatumEnds, view As View) As DatumExtentType
            Return CType(GetProp(Of Integer)(EndKey("extent", datumEnd, view), CInt(DatumExtentType.Model)), DatumExtentType)
        End Function

        Public Sub SetDatumExtentType(datumEnd As DatumEnds, view As View, extentType As DatumExtentType)
            SetProp(EndKey("extent", datumEnd, view), CInt(extentType))
        End Sub

        Public Sub ShowBubbleInView(datumEnd As DatumEnds, view As View)
            SetProp(EndKey("bubble", datumEnd, view), True)
        End Sub

        Public Sub HideBubbleInView(datumEnd As DatumEnds, view As View)
            SetProp(EndKey("bubble", datumEnd, view), False)
        End Sub

        ' The other views of the same kind as the view.
        Public Function GetPropagationViews(view As View) As ISet(Of ElementId)
            Return New HashSet(Of ElementId)(Doc.Elements.OfType(Of View)().Where(Function(v) v.GetType() Is view.GetType() AndAlso v.Id <> view.Id).Select(Function(v) v.Id))
        End Function

        ' Copies what the view changes of the datum into each of the views.
        Public Sub PropagateToViews(view As View, parallelViews As ISet(Of ElementId))
            Dim suffix = "." & view.Id.ToString()
            For Each kv In Bag.Where(Function(x) x.Key.EndsWith(suffix)).ToList()
                Dim name = kv.Key.Substring(0, kv.Key.Length - suffix.Length)
                For Each vid In parallelViews
                    SetProp(name & "." & vid.ToString(), kv.Value)
                Next
            Next
        End Sub

        ' Extents in 3D are not modelled: nothing changes.
        Public Function Maximize3DExtents() As Boolean
            Return False
        End Function
    End Class

    Partial Public Class Level
        Public Function GetPlaneReference() As Reference
            Return New Reference(Me)
        End Function
    End Class

    Partial Public Class Grid
        Public ReadOnly Property Curve As Curve
            Get
                Dim lc = TryCast(LocationValue, LocationCurve)
                Return If(lc Is Nothing, Nothing, lc.Curve)
            End Get
        End Property
    End Class

End Namespace
