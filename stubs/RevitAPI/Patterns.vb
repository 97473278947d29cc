' Plain stand-in for the host API's fill and line patterns (FillPatternElement, FillPattern, FillGrid,
' LinePatternElement, LinePattern, LinePatternSegment), written from the plug-in's calls. The patterns are values;
' their elements keep them in the bag: "target", "orient" and "grids" ("angle offset;angle offset", radians and feet)
' for a fill pattern, "segments" ("Dash 0.01;Space 0.01", feet) for a line pattern. The solid line pattern is no
' element: it has a fixed id of its own.
Namespace Autodesk.Revit.DB

    Partial Public Class FillGrid
        ''' <summary>
        ''' A grid here holds only an angle and an offset. Unlike the host's FillGrid, it keeps no
        ''' origin, shift or dash segments, so every grid is a set of continuous parallel lines.
        ''' </summary>
        Public Property Angle As Double
        Public Property Offset As Double

        Public Sub New(angle As Double, offset As Double)
            Me.Angle = angle
            Me.Offset = offset
        End Sub
    End Class

    ' A pattern without grids is a solid fill.
    Partial Public Class FillPattern
        Public Property Name As String
        Public Property Target As FillPatternTarget
        Public Property HostOrientation As FillPatternHostOrientation
        Private grids As New List(Of FillGrid)

        Public Sub New(name As String, target As FillPatternTarget, orientation As FillPatternHostOrientation)
            Me.Name = name
            Me.Target = target
            HostOrientation = orientation
        End Sub

        Public Sub New(name As String, target As FillPatternTarget, orientation As FillPatternHostOrientation, angle As Double, spacing As Double)
            Me.New(name, target, orientation)
            grids.Add(New FillGrid(angle, spacing))
        End Sub

        ' A crosshatch: the second grid at right angles to the first.
        Public Sub New(name As String, target As FillPatternTarget, orientation As FillPatternHostOrientation, angle As Double, spacing1 As Double, spacing2 As Double)
            Me.New(name, target, orientation, angle, spacing1)
            grids.Add(New FillGrid(angle + Math.PI / 2, spacing2))
        End Sub

        Public ReadOnly Property IsSolidFill As Boolean
            Get
                Return grids.Count = 0
            End Get
        End Property

        Public ReadOnly Property GridCount As Integer
            Get
                Return grids.Count
            End Get
        End Property

        Public Function GetFillGrids() As IList(Of FillGrid)
            Return grids.Select(Function(g) New FillGrid(g.Angle, g.Offset)).ToList()
        End Function

        Public Sub SetFillGrids(fillGrids As IList(Of FillGrid))
            grids = fillGrids.Select(Function(g) New FillGrid(g.Angle, g.Offset)).ToList()
        End Sub

        ' Lines of continuous grids: per unit of area each grid draws 1/offset of length.
        Public ReadOnly Property LengthPerArea As Double
            Get
                Return grids.Where(Function(g) g.Offset > 0).Sum(Function(g) 1 / g.Offset)
            End Get
        End Property

        Public ReadOnly Property LinesPerLength As Double
            Get
                Return LengthPerArea
            End Get
        End Property

        Public ReadOnly Property StrokesPerArea As Double
            Get
                ' This stub always gives 0, where the host computes the strokes its grids draw per
                ' unit of area.
                Return 0
            End Get
        End Property

        Friend Function GridText() As String
            Return String.Join(";", grids.Select(Function(g) ModelFile.Num(g.Angle) & " " & ModelFile.Num(g.Offset)))
        End Function

        Friend Sub ReadGrids(text As String)
            grids = text.Split({";"c}, StringSplitOptions.RemoveEmptyEntries).Select(Function(s) ModelFile.Nums(s)).
                Select(Function(n) New FillGrid(n(0), n(1))).ToList()
        End Sub
    End Class

    Partial Public Class FillPatternElement
        Public Shared Function Create(document As Document, fillPattern As FillPattern) As FillPatternElement
            Dim e = document.AddElement(New FillPatternElement() With {.CategoryId = New ElementId(BuiltInCategory.OST_FillPatterns)})
            e.SetFillPattern(fillPattern)
            Return e
        End Function

        Public Function GetFillPattern() As FillPattern
            Dim p As New FillPattern(Name, CType(GetProp(Of Integer)("target", 0), FillPatternTarget), CType(GetProp(Of Integer)("orient", 0), FillPatternHostOrientation))
            p.ReadGrids(GetProp(Of String)("grids", ""))
            Return p
        End Function

        Public Sub SetFillPattern(fillPattern As FillPattern)
            Name = fillPattern.Name
            SetProp("target", CInt(fillPattern.Target))
            SetProp("orient", CInt(fillPattern.HostOrientation))
            SetProp("grids", fillPattern.GridText())
        End Sub

        Public Shared Function GetFillPatternElementByName(document As Document, target As FillPatternTarget, name As String) As FillPatternElement
            Return document.Elements.OfType(Of FillPatternElement)().FirstOrDefault(Function(e) e.Name = name AndAlso e.GetProp(Of Integer)("target", 0) = target)
        End Function
    End Class

    Partial Public Class LinePatternSegment
        Public Property Type As LinePatternSegmentType
        Public Property Length As Double

        Public Sub New()
        End Sub

        Public Sub New(type As LinePatternSegmentType, length As Double)
            Me.Type = type
            Me.Length = length
        End Sub
    End Class

    Partial Public Class LinePattern
        Public Property Name As String
        Private segments As New List(Of LinePatternSegment)

        Public Sub New(name As String)
            Me.Name = name
        End Sub

        Public Function GetSegments() As IList(Of LinePatternSegment)
            Return segments.Select(Function(s) New LinePatternSegment(s.Type, s.Length)).ToList()
        End Function

        Public Sub SetSegments(segments As IList(Of LinePatternSegment))
            Me.segments = segments.Select(Function(s) New LinePatternSegment(s.Type, s.Length)).ToList()
        End Sub

        Friend Function SegmentText() As String
            Return String.Join(";", segments.Select(Function(s) s.Type.ToString() & " " & ModelFile.Num(s.Length)))
        End Function

        Friend Sub ReadSegments(text As String)
            segments = text.Split({";"c}, StringSplitOptions.RemoveEmptyEntries).Select(Function(s) s.Split(" "c)).
                Select(Function(p) New LinePatternSegment(DirectCast([Enum].Parse(GetType(LinePatternSegmentType), p(0)), LinePatternSegmentType),
                                                          Double.Parse(p(1), CultureInfo.InvariantCulture))).ToList()
        End Sub
    End Class

    Partial Public Class LinePatternElement
        Private Const SolidId As Integer = -3000010   ' the host's number, which the plug-in names

        Public Shared Function GetSolidPatternId() As ElementId
            Return New ElementId(SolidId)
        End Function

        Public Shared Function Create(document As Document, linePattern As LinePattern) As LinePatternElement
            Dim e = document.AddElement(New LinePatternElement())
            e.SetLinePattern(linePattern)
            Return e
        End Function

        Public Function GetLinePattern() As LinePattern
            Dim p As New LinePattern(Name)
            p.ReadSegments(GetProp(Of String)("segments", ""))
            Return p
        End Function

        Public Sub SetLinePattern(linePattern As LinePattern)
            Name = linePattern.Name
            SetProp("segments", linePattern.SegmentText())
        End Sub

        ' The solid pattern (no segments), or the pattern of the element of that id.
        Public Shared Function GetLinePattern(document As Document, id As ElementId) As LinePattern
            If id = GetSolidPatternId() Then Return New LinePattern("Solid")
            Dim e = TryCast(document.GetElement(id), LinePatternElement)
            Return If(e Is Nothing, Nothing, e.GetLinePattern())
        End Function
    End Class

End Namespace
