' Groups room boundary lines by direction, derives combined front and back lines for a room, and
' temporarily hides annotation categories in a view. myRoomLines pairs one main line with the
' parallel sub-lines and room that belong to it, and its shared lookups find an entry by the main
' line's direction. myRoomSegSorter reduces a growing list of sub-lines to a direction, an angle
' and a merged line. myViewportCatVis snapshots a view's template and category visibility when it
' is constructed, so that ClearVisOfCats and then ResetVisOfCats can hide those categories and
' later restore them.
Imports Autodesk.Revit.DB

Public Class myRoomLines

    Public Property MainLine() As Line
    Public ReadOnly Property Length() As Double
        Get
            If MainLine IsNot Nothing Then Length = MainLine.Length Else Length = 0.0
        End Get
    End Property
    Public ReadOnly Property Direction() As XYZ
        Get
            ' Yields Nothing when no main line is set, so callers must check before using the
            ' direction.
            If MainLine IsNot Nothing Then Direction = MainLine.Direction
        End Get
    End Property
    Public ReadOnly Property DirectionAng() As Double
        Get
            If MainLine IsNot Nothing Then DirectionAng = MainLine.Direction.myAngle(False)
        End Get
    End Property

    ''' <summary>
    ''' True when there are no sub-lines; otherwise every sub-line direction must match the main
    ''' line's direction under nearlyequals at 0.001.
    ''' </summary>
    Public ReadOnly Property SubLinesOK() As Boolean
        Get
            If Sublines IsNot Nothing AndAlso Sublines.Count > 0 Then
                For Each sl As Line In Sublines
                    If Not sl.Direction.nearlyequals(MainLine.Direction, 0.001, False, False, -1.0) Then Return False
                Next
            End If : Return True
        End Get
    End Property

    Public Property Room() As Architecture.Room

    Public ReadOnly Property RoomLocation() As XYZ
        Get
            If Room IsNot Nothing Then Return Room.myLocation Else Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Falls back in three steps: a merged line at the front relative to the room location, then
    ''' the longest merged line, then the longest single sub-line.
    ''' </summary>
    Public ReadOnly Property FrontLine() As Line
        Get
            Dim l As Line = myMakeLongestLine(Sublines, 0.01, 1.5, lineLocation.Front, RoomLocation)
            If l IsNot Nothing Then Return l
            l = myMakeLongestLine(Sublines, 0.01, 1.5, lineLocation.Longest, RoomLocation)

            If l IsNot Nothing Then Return l
            Return myLongestLine(Sublines)
        End Get
    End Property
    ''' <summary>
    ''' Unlike FrontLine, there is no last fallback to a single sub-line, so this can return
    ''' Nothing.
    ''' </summary>
    Public ReadOnly Property BackLine() As Line
        Get
            Dim l As Line = myMakeLongestLine(Sublines, 0.01, 1.5, lineLocation.Back, RoomLocation)
            If l IsNot Nothing Then Return l
            Return myMakeLongestLine(Sublines, 0.01, 1.5, lineLocation.Longest, RoomLocation)

        End Get
    End Property

    Public Property Processed() As Boolean = False
    Public Property Sublines() As New List(Of Line)

    Public Sub New()

    End Sub

    Public Sub New(ByVal sl As List(Of Line), ByVal mainL As Line, ByVal rm As Architecture.Room)

        MainLine = mainL
        Sublines = sl
        Room = rm
    End Sub

    ''' <summary>
    ''' Largest distance from the main line to any sub-line, for example 0.5 when the sub-lines lie
    ''' 0.2 and 0.5 away; 0 when there is no main line or no sub-lines.
    ''' </summary>
    Public ReadOnly Property MaxOffset() As Double
        Get
            Dim offs As Double = 0.0
            If MainLine IsNot Nothing Then
                For Each sl As Line In Sublines
                    Dim o As Double = XYZMath.DistBetweenParallelLines(MainLine, sl)
                    If o > offs Then offs = o
                Next
            End If
            Return offs
        End Get
    End Property
    ''' <summary>
    ''' Uses the first entry whose main line direction matches dir. Offset is only written on a
    ''' match, so on a Nothing result it keeps the caller's value.
    ''' </summary>
    Public Shared Function myGetSubLines(ByVal mrll As List(Of myRoomLines), ByVal dir As XYZ, ByRef Offset As Double) As List(Of Line)
        For Each mrl As myRoomLines In mrll
            If mrl.MainLine.Direction.nearlyequals(dir, 0.001, False, False, -1.0) Then
                Offset = mrl.MaxOffset
                Return myDuplicate(mrl.Sublines)
            End If
        Next
        Return Nothing
    End Function
    Public Shared Function myGetMrl(ByVal mrll As List(Of myRoomLines), ByVal dir As XYZ) As myRoomLines
        For Each mrl As myRoomLines In mrll
            If mrl.MainLine.Direction.nearlyequals(dir, 0.001, False, False, -1.0) Then
                Return mrl
            End If
        Next
        Return Nothing
    End Function

End Class

Public Class myRoomSegSorter
    Public ReadOnly Property Direction() As XYZ
        Get
            ' Direction and both angles come from the longest sub-line, so adding a longer line
            ' can change them.
            Return myLongestLine(sublines).Direction
        End Get
    End Property
    Public ReadOnly Property RadAngle() As Double
        Get
            Return myLongestLine(sublines).Direction.myAngle(True)
        End Get
    End Property
    Public ReadOnly Property DegAngle() As Double
        Get
            Return Utils.rad2deg(RadAngle)
        End Get
    End Property
    Public Property sublines() As List(Of Line)
    Public ReadOnly Property LongestLine() As Line
        Get
            Return myLongestLine(sublines)

        End Get
    End Property
    Public ReadOnly Property CombinedLine() As Line
        Get
            ' Merges the sub-lines without a room location and falls back to the longest single
            ' line when no merged line is produced.
            Dim l As Line = myMakeLongestLine(sublines, 0.01, 1.5, lineLocation.Longest, Nothing)
            If l Is Nothing Then Return myLongestLine(sublines)
            Return l
        End Get
    End Property

    Public Sub New(ByVal l As Line)
        sublines = New List(Of Line) From {l}
    End Sub
End Class
Public Class myViewportCatVis

    Public ReadOnly Property Title() As String
        Get
            If View IsNot Nothing Then
                Return View.Title
            End If
        End Get
    End Property
    Public Property SavedTemplateId() As ElementId
    Public ReadOnly Property ViewID() As ElementId
        Get
            Return View.Id
        End Get
    End Property
    Public Property View() As View
    Public Property ViewPort() As Viewport
    Public ReadOnly Property VPID() As ElementId
        Get
            If ViewPort IsNot Nothing Then Return ViewPort.Id
            Return ElementId.InvalidElementId
        End Get
    End Property

    ''' <summary>
    ''' Built again on each access. Its order must stay fixed, because ResetVisOfCats pairs each
    ''' category with the snapshot value at the same index.
    ''' </summary>
    Public ReadOnly Property DefaultCategories() As List(Of Category)
        Get
            Return New List(Of Category) From {myBuiltinCategoryAsCategory(BuiltInCategory.OST_Grids),
                myBuiltinCategoryAsCategory(BuiltInCategory.OST_Sections),
                myBuiltinCategoryAsCategory(BuiltInCategory.OST_CLines),
                myBuiltinCategoryAsCategory(CType(-2000530, BuiltInCategory)),
                myBuiltinCategoryAsCategory(BuiltInCategory.OST_ElevationMarks)
                }
        End Get
    End Property
    ''' <summary>
    ''' Visibility snapshot taken in the constructor, before any clearing.
    ''' </summary>
    Private Property mCatVisInView() As New List(Of Boolean)

    Public Function CatVisInView() As List(Of Boolean)
        Dim l As New List(Of Boolean)
        For Each cat As Category In DefaultCategories
            l.Add(cat.myVisible(View))
        Next
        Return l
    End Function

    Public Property isClear() As Boolean = False

    ''' <summary>
    ''' The isClear guard makes repeated calls do nothing until a reset. A transaction is started
    ''' only when the document is not already modifiable, and it is committed only if this method
    ''' started it, so the method also works inside a caller's open transaction.
    ''' </summary>
    Public Function ClearVisOfCats()
        If isClear = False Then
            Dim t As New Transaction(View.Document, "ClearVis")
            If View.Document.IsModifiable = False Then t.Start()
            myClearTemplate(View)
            For Each cat As Category In DefaultCategories
                If cat.AllowsVisibilityControl(View) Then cat.Visible(View) = False Else cat.myCategoryName("\")
            Next
            If t.HasStarted Then t.Commit()
            isClear = True
        End If
    End Function
    Public Function ResetVisOfCats()
        ' Restores only when the view has no template and the view was cleared. isClear is set
        ' back to False even when the snapshot is empty and nothing is restored.
        If View.ViewTemplateId.IntegerValue = -1 AndAlso isClear = True Then
            If mCatVisInView IsNot Nothing AndAlso mCatVisInView.Count > 0 Then
                Dim t As New Transaction(View.Document, "ResetVis")
                If View.Document.IsModifiable = False Then t.Start()
                Dim index As Integer = 0
                For Each cat As Category In DefaultCategories
                    If cat.AllowsVisibilityControl(View) Then cat.Visible(View) = mCatVisInView(index)
                    index += 1
                Next
                ' Puts back the template that was recorded at construction.
                View.ViewTemplateId = SavedTemplateId
                If t.HasStarted Then t.Commit()
            End If
            isClear = False
        End If
    End Function
    ''' <summary>
    ''' Template id and visibility are captured here, so the object must be created before the view
    ''' is changed.
    ''' </summary>
    Public Sub New(ByVal v As View)
        View = v
        SavedTemplateId = View.ViewTemplateId
        mCatVisInView = CatVisInView()
    End Sub

End Class
