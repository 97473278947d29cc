' Holds the layout record for one view placed, or to be placed, on a sheet: its size, position,
' row, column and page, plus the viewport or view id it belongs to. It also converts points
' between sheet coordinates and the view's model coordinates. psToMS and msToPS both start from
' the viewport's box centre and the view's crop centre, scale by the view's Scale and rotate
' through the crop box transform, so for the same viewport each undoes the other. The two comparer
' classes order records for sorting, by row then column or by page, row and column, so Row, Column
' and Page must be filled before a sort.
Imports Autodesk.Revit.DB

Public Class pageSorterClass
    Private mWidth As Double 'required
    Private mHeight As Double 'required
    Private mX As Double 'required actual design distances -- not the same scale as the Viewport width and height
    Private mY As Double 'required
    Private mRow As Integer 'required
    Private mColumn As Integer 'required
    Private mPage As Integer 'required
    Private mRowHeight As Double 'required
    ''' <summary>
    ''' -1 marks a record that is not aligned with another; FindAlignedItem compares against this
    ''' value, so passing -1 there matches the first unaligned record.
    ''' </summary>
    Property AlignWith As Integer = -1
    ''' <summary>
    ''' Read by modelView only when viewPort is Nothing; with the invalid-id default, modelView
    ''' returns Nothing.
    ''' </summary>
    Property viewId As ElementId = ElementId.InvalidElementId
    ''' <summary>
    ''' Returns the list index of the first record whose AlignWith equals mainView, or -1 when none
    ''' does or the list is empty; it reads only the list, never this instance.
    ''' </summary>
    Function FindAlignedItem(psl As List(Of pageSorterClass), mainView As Integer) As Integer
        Dim index As Integer = 0
        For Each ps As pageSorterClass In psl
            If ps.AlignWith = mainView Then
                Return index
            End If
            index = index + 1
        Next
        Return -1
    End Function

    Property viewPort As Autodesk.Revit.DB.Viewport
    ''' <summary>
    ''' Returns Nothing when there is no viewport or the viewport is not placed on a sheet (its
    ''' SheetId is invalid); otherwise the sheet is looked up in the viewport's own document.
    ''' </summary>
    ReadOnly Property sheetView As ViewSheet
        Get
            If viewPort IsNot Nothing Then
                If viewPort.SheetId.Equals(ElementId.InvalidElementId) Then
                    Return Nothing
                Else
                    Return TryCast(myGetElement(viewPort.SheetId, viewPort.Document), ViewSheet)
                End If
            End If
        End Get
    End Property
    ''' <summary>
    ''' Maps a sheet point to model space: offset from the viewport centre, multiplied by the view
    ''' scale, rotated by the crop box transform, then added to the crop centre. Example: viewport
    ''' centre (1,1,0), psPt (1.02,1,0) and scale 50 give an offset of (0.02,0,0), scaled to (1,0,0)
    ''' before rotation. annCP and clCP receive the annotation crop and model crop centres only for
    ''' non-section views. Returns Nothing without a viewport.
    ''' </summary>
    Function psToMS(psPt As XYZ, Optional ByRef annCP As XYZ = Nothing, Optional ByRef clCP As XYZ = Nothing) As XYZ
        If Me.viewPort IsNot Nothing Then
            Dim vpGraphicOffset As XYZ = Me.viewPort.GetBoxCenter
            Dim myView As View = Me.modelView
            Dim scale As Double = myView.Scale
            Dim psOffSet As XYZ = Nothing
            Dim cropOffset As XYZ = Nothing
            Dim mySec As ViewSection = TryCast(myView, ViewSection)
            ' Plans and other non-section views use the crop box midpoint as the model point that
            ' sits at the viewport centre.
            If mySec Is Nothing Then
                'same as cropping crop boundary
                'get crop setup, page size, crop size and the difference between the model cloud's center and the active crop's center

                cropOffset = (myView.CropBox.Min + myView.CropBox.Max) / 2
                psOffSet = psPt.Subtract(vpGraphicOffset)
                Dim vcsm = myView.GetCropRegionShapeManager
                Dim annCrop = curveloopPtsasPts(vcsm.GetAnnotationCropShape)
                Dim cl = curveloopPtsasPts(vcsm.GetCropShape.First)
                Dim annCenter = myGetMidPt(annCrop)
                Dim clCenter = myGetMidPt(cl)
                annCP = annCenter
                clCP = clCenter
            Else 'viewsection
                ' Sections take their model centre from myViewMidPtandBB instead of the crop box
                ' midpoint, so annCP and clCP stay as the caller passed them.
                Dim mybb = mySec.BoundingBox(Nothing)
                Dim cropMidLog = ""
                Dim vBB As BoundingBoxXYZ = Nothing
                cropOffset = myViewMidPtandBB(mySec, cropMidLog, vBB, 0)
                psOffSet = psPt.Subtract(vpGraphicOffset)
            End If

            ' OfVector applies only the rotation of the crop transform, so the scaled offset is
            ' turned into model axes without being shifted.
            Dim msOffSet As XYZ = myView.CropBox.Transform.OfVector(psOffSet.Multiply(scale))
            Return cropOffset.Add(msOffSet)
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Inverse of psToMS: subtract the crop centre (or the section midpoint), divide by scale, undo
    ''' the crop rotation and add the viewport centre. With scale 50, a model offset of (1,0,0)
    ''' becomes 0.02 on the sheet. Returns Nothing without a viewport.
    ''' </summary>
    Function msToPS(msPt As XYZ) As XYZ
        If Me.viewPort IsNot Nothing Then
            Dim myView As View = Me.modelView
            Dim cropOffset As XYZ = (myView.CropBox.Min + myView.CropBox.Max) / 2

            Dim mySec As ViewSection = TryCast(myView, ViewSection)
            If mySec IsNot Nothing Then
                Dim mybb = mySec.BoundingBox(Nothing)
                Dim cropMidLog = ""
                Dim vBB As BoundingBoxXYZ = Nothing
                cropOffset = myViewMidPtandBB(mySec, cropMidLog, vBB, 0)
            End If

            Dim msOffSet As XYZ = msPt.Subtract(cropOffset)

            Dim vpGraphicOffset As XYZ = Me.viewPort.GetBoxCenter
            Dim scale As Double = myView.Scale

            Dim psOffSet As XYZ = myView.CropBox.Transform.Inverse.OfVector(msOffSet.Multiply(1 / scale))
            Return vpGraphicOffset.Add(psOffSet)
        Else
            Return Nothing
        End If

    End Function
    ''' <summary>
    ''' Prefers the view shown by viewPort and falls back to the stored viewId unless it is -1. Both
    ''' lookups go through the active document, not the viewport's own document.
    ''' </summary>
    ReadOnly Property modelView As View
        Get
            If Me.viewPort IsNot Nothing Then
                Dim modelViewId = Me.viewPort.ViewId
                Return TryCast(MYactiveDoc.doc.GetElement(modelViewId), View)
            ElseIf Me.viewId IsNot Nothing AndAlso Me.viewId.IntegerValue <> -1 Then
                Return TryCast(MYactiveDoc.doc.GetElement(Me.viewId), View)
            Else
                Return Nothing
            End If
        End Get
    End Property
    ''' <summary>
    ''' Crop box midpoint of modelView; it needs viewPort or a valid viewId set first, because
    ''' modelView can be Nothing.
    ''' </summary>
    ReadOnly Property viewCentre As XYZ
        Get
            Return (Me.modelView.CropBox.Min + Me.modelView.CropBox.Max) / 2
        End Get
    End Property

    ''' <summary>
    ''' Requires viewPort to be set.
    ''' </summary>
    ReadOnly Property VPCentre As XYZ
        Get
            Return Me.viewPort.GetBoxCenter
        End Get
    End Property

    Property RowGroup As Integer
    Property groupRowHeight As Double
    Property RowHeight As Double
        Set(value As Double)
            mRowHeight = value
        End Set
        Get
            Return mRowHeight
        End Get
    End Property
    Property LabelHeight As Double
    Property Width As Double
        Set(value As Double)
            mWidth = value
        End Set
        Get
            Return mWidth
        End Get
    End Property
    Property Height As Double
        Set(value As Double)
            mHeight = value
        End Set
        Get
            Return mHeight
        End Get
    End Property
    Property X As Double
        Set(value As Double)
            mX = value
        End Set
        Get
            Return mX
        End Get
    End Property
    Property Y As Double
        Set(value As Double)
            mY = value
        End Set
        Get
            Return mY
        End Get
    End Property
    Property Row As Integer
        Set(value As Integer)
            mRow = value
        End Set
        Get
            Return mRow
        End Get
    End Property
    Property Column As Integer
        Set(value As Integer)
            mColumn = value
        End Set
        Get
            Return mColumn
        End Get
    End Property
    Property Page As Integer
        Set(value As Integer)
            mPage = value
        End Set
        Get
            Return mPage
        End Get
    End Property
    Public Sub New()

    End Sub
End Class
Class pageSorterSortByRowColClass
    Implements IComparer(Of pageSorterClass)

    ''' <summary>
    ''' Orders by Row ascending, then by Column ascending. Records with equal Row and Column compare
    ''' as equal, so an unstable sort may leave them in any order.
    ''' </summary>
    Function Compare(x As pageSorterClass, y As pageSorterClass) As Integer Implements IComparer(Of pageSorterClass).Compare
        If x.Row <> y.Row Then
            If x.Row < y.Row Then
                Return -1
            Else
                Return 1
            End If
        Else
            'rows are equal
            Return x.Column.CompareTo(y.Column)
        End If
    End Function
End Class

Class pageSorterSortByPageRowColClass
    Implements IComparer(Of pageSorterClass)

    ''' <summary>
    ''' Orders by Page, then Row, then Column, all ascending. For example, page 1 row 2 column 0
    ''' comes before page 1 row 2 column 3, and both come before any page 2 record.
    ''' </summary>
    Function Compare(x As pageSorterClass, y As pageSorterClass) As Integer Implements IComparer(Of pageSorterClass).Compare
        If x.Page <> y.Page Then
            Return x.Page.CompareTo(y.Page)
        Else
            'pages are equal
            If x.Row <> y.Row Then
                Return x.Row.CompareTo(y.Row)
            Else
                Return x.Column.CompareTo(y.Column)
            End If
        End If
    End Function


End Class
