' Two Revit commands rewrite linear dimensions: one merges a run of adjacent segments of a single
' dimension, and the other joins two parallel dimensions into one. Both loop on picks until the
' pick is not a dimension, then build a new ReferenceArray from the source references. They create
' the replacement on the source's line, view and dimension type before deleting the source in a
' separate transaction. Each pass runs inside a TransactionGroup that is assimilated, so creation
' and deletion undo as one step. The join also passes its result through deleteZeroDims, which
' drops references that form zero-length segments and rebuilds the dimension once more.
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Selection
Imports System.Windows.Forms

''' <summary>
''' Manual mode is needed because main opens its own transaction group and transactions instead of
''' relying on one supplied by Revit.
''' </summary>
<Transaction(TransactionMode.Manual), Journaling(JournalingMode.UsingCommandData)>
Public Class dimsCombine
    Implements IExternalCommand
    ''' <summary>
    ''' These shared fields are set on each Execute from the incoming command data, so shared code
    ''' can reach the active UI document and application.
    ''' </summary>
    Public Shared mdoc As UIDocument
    Public Shared app As Autodesk.Revit.ApplicationServices.Application
    Public Shared commandData As ExternalCommandData
    Public Function Execute(ByVal commandData As Autodesk.Revit.UI.ExternalCommandData,
                            ByRef message As String,
                            ByVal elements As Autodesk.Revit.DB.ElementSet) As Autodesk.Revit.UI.Result Implements Autodesk.Revit.UI.IExternalCommand.Execute

        app = commandData.Application.Application
        mdoc = commandData.Application.ActiveUIDocument

        Utils.myDocInit(commandData)
        dimsCombine.main()
        batchMode = False
        Return Autodesk.Revit.UI.Result.Succeeded
    End Function
    Public Shared Sub main()
        Dim rc As String
        Dim i As Integer

        Do
            ' Anything that does not cast to Dimension, including Nothing, ends the loop and the
            ' command.
            Dim dimRef = TryCast(Utils.pickAnElement("Pick a dimension", New dimensionSelectionFilter), Dimension)
            If dimRef Is Nothing Then Exit Do
            Dim dimension As Dimension = dimRef

            ' This is a diagnostic path: it copies each reference's stable representation to the
            ' clipboard, shows it, and ends the command after the first pick.
            If debugAr Then
                Dim car As ReferenceArray = dimension.References
                Dim s As String
                For Each r As Reference In dimension.References
                    s = s & r.ConvertToStableRepresentation(dimension.Document) & vbCrLf
                Next
                Clipboard.SetText(s)
                MsgBox(s)
                Exit Sub
            End If

            Dim segs As DimensionSegmentArray = dimension.Segments
            ' A combine needs at least two segments to merge, so a shorter dimension sends the
            ' user back to pick again.
            If segs.Size < 2 Then
                MsgBox("Dimension must have at least two segments")
                Continue Do
            End If

            ' This builds entries such as "0{1.20}1{3.40}", giving each segment's index and its
            ' value formatted in project display units to two decimals, for the selection dialog
            ' to list.
            Dim ss As String = ""
            Dim ssi As Integer = 0
            For Each seg As DimensionSegment In segs
                ss = ss + ssi.ToString + "{" + Utils.unitsNativetoProjDisplay(seg.Value, Nothing, 2) + "}"
                ssi = ssi + 1
            Next
retry:
            rc = Utils.advancedErrorlogbox(ss, "Select two or more sequential items to combine",
                                           "Combine", "{", "}", "ID{Value", True, "JOIN DIMENSIONS", True, 0.5, 0, 0,
                                           Nothing, False, False, Nothing, True, False, False, "", False, False,
                                           Nothing, False, Nothing, False)
            ' A result of "2" from the dialog is treated as cancel and ends the loop.
            If rc = "2" Then Exit Do
            'rc format = "0{4}etcstuff, 1{4.124}moreetcstuff...

            Dim oss = Utils.stringToArray(rc, False, "}", "{", -1, -1)
            Dim intAr As New List(Of Integer)
            ' Each returned row is one chosen segment, and column 0 holds its index, so fewer than
            ' two rows means there is nothing to merge.
            If oss.GetUpperBound(0) < 1 Then
                MsgBox("You must pick at least two sequential values")
                GoTo retry
            End If
            For i = 0 To oss.GetUpperBound(0)
                intAr.Add(oss(i, 0))
            Next
            ' Segment k spans references k and k+1, so merging segments min to max removes
            ' references min+1 to max. For example, picking segments 1 and 2 drops reference 2,
            ' and the kept references 0, 1, 3 form one merged span. Any unpicked segments between
            ' min and max are merged too.
            Dim starti As Integer = intAr.Min + 1
            Dim endi As Integer = intAr.Max


            'create the new dim
            Dim refs As New ReferenceArray
            Dim iref As Integer = 0
            For Each r As Reference In dimension.References
                ' The Then branch is empty, so only references outside the removed range are kept,
                ' in their original order.
                If iref >= starti And iref <= endi Then
                Else
                    refs.Append(r)
                End If
                iref = iref + 1
            Next

            Dim line1 As Line = dimension.Curve
            ' Creating the replacement and deleting the original both happen inside this group,
            ' and Assimilate folds them into one "Combine Dimensions" undo entry.
            Dim tg As TransactionGroup = New TransactionGroup(dimension.Document, "Combine Dimensions")
            tg.Start()

            Dim dimNew = dims.CreateDimensionElement(myGetElement(dimension.OwnerViewId, Nothing),
                                                     line1, refs, dimension.DimensionType, False, False, False)
            ' The original is deleted only after the replacement exists, using the references
            ' copied from it.
            Utils.transStart("Delete Dimension", False)
            dimension.Document.Delete(dimension.Id)
            Utils.transStop(True, False, False)
            tg.Assimilate()
        Loop
    End Sub
End Class

<Transaction(TransactionMode.Manual), Journaling(JournalingMode.UsingCommandData)>
Public Class dimsJoin
    Implements IExternalCommand
    Public Shared mdoc As UIDocument
    Public Shared app As Autodesk.Revit.ApplicationServices.Application
    Public Shared commandData As ExternalCommandData
    Public Function Execute(ByVal commandData As Autodesk.Revit.UI.ExternalCommandData,
                            ByRef message As String,
                            ByVal elements As Autodesk.Revit.DB.ElementSet) As Autodesk.Revit.UI.Result Implements Autodesk.Revit.UI.IExternalCommand.Execute

        app = commandData.Application.Application
        mdoc = commandData.Application.ActiveUIDocument

        Utils.myDocInit(commandData)
        dimsJoin.main()
        batchMode = False
        Return Autodesk.Revit.UI.Result.Succeeded
    End Function
    Public Shared Sub main()
        Do
            Dim dimensionRef1 = TryCast(Utils.pickAnElement("Pick the first dimension", New dimensionSelectionFilter), Dimension)
            If dimensionRef1 Is Nothing Then Exit Do
            ' Cancelling or missing on either pick ends the command.
            Dim dimensionRef2 = TryCast(Utils.pickAnElement("Pick the second dimension", New dimensionSelectionFilter), Dimension)
            If dimensionRef2 Is Nothing Then Exit Do

            'get basic geometry
            Dim lineD1 = TryCast(dimensionRef1.Curve, Line)
            Dim lineD2 = TryCast(dimensionRef2.Curve, Line)
            ' The directions must match within 0.001; otherwise the user restarts from the first
            ' pick.
            If Not lineD1.Direction.nearlyEquals(lineD2.Direction, 0.001, False, True, -1) Then
                MsgBox("Dimensions are not parallel. Try again.")
                Continue Do
            End If
            ' Picking the same dimension twice passes the parallel test, so it is caught here
            ' instead.
            If dimensionRef1.Id.IntegerValue = dimensionRef2.Id.IntegerValue Then
                MsgBox("You have picked the same dimension twice. Please try again.")
                Continue Do
            End If

            'create the new dim
            Dim refs As New ReferenceArray
            ' The first dimension's references come first, followed by the second's. Where the two
            ' share a point, this order creates zero-length segments that deleteZeroDims removes.
            For Each r As Reference In dimensionRef1.References
                refs.Append(r)
            Next
            For Each r As Reference In dimensionRef2.References
                refs.Append(r)
            Next

            ' The joined dimension takes the first dimension's line, view and type.
            Dim line1 As Line = dimensionRef1.Curve
            Dim tg As TransactionGroup = New TransactionGroup(dimensionRef1.Document, "Join Dimensions")
            tg.Start()

            deleteZeroDims(dims.CreateDimensionElement(myGetElement(dimensionRef1.OwnerViewId, Nothing),
                                                          line1, refs, dimensionRef1.DimensionType, False, False, False))

            Utils.transStart("Delete Dimensions", False)
            dimensionRef1.Document.Delete(dimensionRef1.Id)
            dimensionRef2.Document.Delete(dimensionRef2.Id)
            Utils.transStop(True, False, False)
            tg.Assimilate()
        Loop
    End Sub
    ''' <summary>
    ''' This rebuilds d without the references that create zero-length segments and deletes d, or it
    ''' returns d untouched when no segment is zero.
    ''' </summary>
    Public Shared Function deleteZeroDims(ByVal d As Dimension) As Dimension
        Dim segs = d.Segments
        Dim i As Integer = 0
        Dim zeroindexes As New List(Of Integer)
        For Each seg As DimensionSegment In segs
            If nearlyEquals(seg.Value, 0, 0.00000001) Then
                ' Segment i lies between references i and i+1, so the later reference is recorded.
                ' For example, with references A, B, C, C2, D and segment 2 (C to C2) at zero,
                ' index 3 is dropped, leaving A, B, C, D.
                zeroindexes.Add(i + 1)
            End If
            i = i + 1
        Next
        ' When no segment is zero, nothing is created or deleted and the same dimension is
        ' returned.
        If zeroindexes.Count > 0 Then

            Dim newrefs As New ReferenceArray
            Dim r As Reference
            Dim rref As Integer = 0
            For Each r In d.References
                If zeroindexes.Contains(rref) Then
                Else
                    newrefs.Append(r)
                End If
                rref = rref + 1
            Next

            Dim line1 As Line = d.Curve
            Dim dimension1 = dims.CreateDimensionElement(myGetElement(d.OwnerViewId, Nothing),
                                                         line1, newrefs, d.DimensionType, False, False, False)

            ' When called from dimsJoin, this deletion falls inside that command's open
            ' transaction group.
            Utils.transStart("Delete Dimension", False)
            d.Document.Delete(d.Id)
            Utils.transStop(True, False, False)
            Return dimension1

        Else : Return d
        End If
    End Function
End Class
