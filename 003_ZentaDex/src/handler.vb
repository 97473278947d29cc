' Suppresses room-not-enclosed warnings during a transaction, compares Revit lines by length and
' endpoints within a tolerance, and holds a face with its points and area. The face holder derives
' a bounding box, centroid and lowest Z from its point list. The three classes share no state.
Imports Autodesk.Revit.DB,ARDB
Public Class RoomWarningSwallower
    Implements IFailuresPreprocessor

    Public Function PreprocessFailures(failuresAccessor As FailuresAccessor) As FailureProcessingResult _
        Implements IFailuresPreprocessor.PreprocessFailures
        Dim fmas As IList(Of FailureMessageAccessor) = New List(Of FailureMessageAccessor)()
        fmas = failuresAccessor.GetFailureMessages()
        For Each fma As FailureMessageAccessor In fmas
            ' Only RoomNotEnclosed warnings are deleted. Every other failure is left in place, and
            ' Continue lets the transaction go on.
            Select Case fma.GetFailureDefinitionId()
                Case BuiltInFailures.RoomFailures.RoomNotEnclosed
                    failuresAccessor.DeleteWarning(fma)
            End Select
        Next fma

        Return FailureProcessingResult.Continue
    End Function
End Class

Public Class lineEqualityComparer
    Implements IEqualityComparer(Of Line)
    Overloads Function [Equals](x As Line, y As Line) As Boolean Implements IEqualityComparer(Of Line).Equals
        ' Length is checked first so that clearly different lines are rejected early. The
        ' endpoints are then matched within 0.001 in both orientations, so a line and its reversed
        ' copy count as equal.
        If x.Length.nearlyequals(y.Length, 0.0001) Then
            If x.GetEndPoint(0).nearlyequals(y.GetEndPoint(0), 0.001, False, False, -1) Then
                Return x.GetEndPoint(1).nearlyequals(y.GetEndPoint(1), 0.001, False, False, -1)
            ElseIf x.GetEndPoint(0).nearlyequals(y.GetEndPoint(1), 0.001, False, False, -1) Then
                Return x.GetEndPoint(1).nearlyequals(y.GetEndPoint(0), 0.001, False, False, -1)
            End If
        End If
        Return False
    End Function

    Public Overloads Function GetHashCode(obj As Line) As Integer Implements IEqualityComparer(Of Line).GetHashCode
        ' A constant hash puts every line in the same bucket, so hash-based collections fall back
        ' to Equals for every comparison. That keeps results consistent with the tolerance-based
        ' match, which cannot produce stable hashes.
        Return 0
    End Function
End Class

Public Class siteFaceClass
    Private mFace As Face
    Private mPoints As List(Of XYZ)
    Private mArea As Double
    Private mBoundingBox As BoundingBoxXYZ
    Private mCentroid As XYZ
    Public ReadOnly Property Centroid As XYZ
        Get
            ' The box is built only on the first read and is then reused, so later changes to
            ' Points show up here only after BoundingBoxXYZ has been read.
            If mBoundingBox Is Nothing Then
                mBoundingBox = New BoundingBoxXYZ With {.Min = mPoints.myGetMinXYZ, .Max = mPoints.myGetMaxXYZ}
            End If
            mCentroid = XYZMath.Midpoint(mBoundingBox.Min, mBoundingBox.Max)
            Return mCentroid
        End Get
    End Property
    Public Property Face As Face
        Get
            Return mFace
        End Get
        Set(value As Face)
            mFace = value
        End Set
    End Property
    Public Property Points As List(Of XYZ)
        Get
            Return mPoints
        End Get
        Set(value As List(Of XYZ))
            mPoints = value
        End Set
    End Property
    Public Property Area As Double
        Get
            Return mArea
        End Get
        Set(value As Double)
            mArea = value
        End Set
    End Property
    Public ReadOnly Property MinZ As Double
        Get
            ' Returns 0 when Points is unset or empty instead of reading a minimum.
            If mPoints IsNot Nothing AndAlso mPoints.Count > 0 Then
                Return mPoints.myGetMinXYZ.Z
            Else
                Return 0
            End If
        End Get
    End Property
    Public ReadOnly Property BoundingBoxXYZ As BoundingBoxXYZ
        Get
            ' Rebuilt on every read. It also overwrites the cached box that Centroid uses.
            mBoundingBox = New BoundingBoxXYZ With {.Min = mPoints.myGetMinXYZ, .Max = mPoints.myGetMaxXYZ}
            Return mBoundingBox
        End Get
    End Property
End Class
