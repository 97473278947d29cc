' A Revit external command that lets the user pick linear dimensions again and again and moves any
' segment value text that is too long for its segment. Execute reads the dimension settings once,
' then passes each picked batch to offsetdimtext. For every adjustable segment, offsetdimtext
' estimates the text width with System.Drawing (through getFontfrmTextNoteType, textLength and
' measWidth) and compares it with the segment value to decide whether the text fits. The segments
' of the whole batch go into one ordered list of mydimseg records, and each record's neighbours
' decide whether its text shifts left, right or is stacked upward. checkForReversedDimension flips
' the direction first when the text sits on the other side of the dimension line.
Imports System.Collections.Generic
Imports Autodesk.Revit
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI.Selection
Imports System.Exception
Imports Autodesk.Revit.Attributes
<Transaction(TransactionMode.Manual),
 Journaling(JournalingMode.NoCommandData)>
Public Class dimTextFit : Implements IExternalCommand
    Public Shared mdoc As UIDocument
    Public Shared app As Autodesk.Revit.ApplicationServices.Application
    Public Shared commandData As ExternalCommandData
    ''' <summary>
    ''' Filled at the start of Execute from the settings form; its minimumOffsetUp and Leaders
    ''' values are passed to every batch.
    ''' </summary>
    Public Shared dimSettings As myDimsClass
    Public Shared dimType As DimensionType

    Public Function Execute(ByVal commandData As ExternalCommandData, ByRef message As String, ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute

        'get the dimension settings
        dimSettings = dimSettingsForm.getDimData()
        ' Takes the first linear dimension type that getDimStyles returns for the style named in
        ' the settings.
        dimType = getDimStyles(DimensionStyleType.Linear, Nothing, dimSettings.DimStyle).First

        Dim colDims As List(Of DB.Element)
        ' Runs one pick-and-adjust round per pass until pickDimsLinear returns Nothing, which
        ' happens when the user cancels the selection.
        Do
            Dim myrefs = pickDimsLinear()
            If myrefs Is Nothing Then Exit Do
            colDims = New List(Of DB.Element)
            For Each r As Reference In myrefs
                colDims.Add(myGetElement(r.ElementId, Nothing))
            Next
            ' The picked elements are placed in a new list on each pass, so every batch is
            ' classified and moved only against its own segments.
            offsetdimtext(colDims, dimSettings.minimumOffsetUp, dimSettings.Leaders)

        Loop


    End Function


    ''' <summary>
    ''' Finds whether a linear dimension's text lies on the side opposite to the vector that
    ''' vectorNormal gives for the line direction. It decides from the first segment whose text is
    ''' off the line and returns False for curved dimensions, for inline text, or when no segment
    ''' gives an answer.
    ''' </summary>
    Public Shared Function checkForReversedDimension(dimen As Dimension) As Boolean


        If dimen Is Nothing Then Return False
        Dim myLine = TryCast(dimen.Curve, Line)
        If myLine Is Nothing Then Return False

        Dim vDim = myLine.Direction
        If myDimenTextInline(dimen) Then Return False


        Dim normVec = vectorNormal(vDim)
        For Each s As DimensionSegment In dimen.Segments

            Dim tp = s.TextPosition
            If tp Is Nothing Then Continue For

            Dim mline = Line.CreateBound(tp, tp.Add(normVec))

            ' The text position projected onto the dimension line gives the foot of the offset,
            ' and the offset direction is measured from that foot to the text.
            Dim pPoint = projectPointtoLine(tp, myLine)

            ' Text lying on the dimension line, within 0.001, is skipped; only offset text goes on to the direction test.
            If nearlyequals(tp, pPoint, 0.001, False, False, -1) Then Continue For

            Dim mline2 As Line = Nothing
            Try
                ' If the two points are too close for Line.CreateBound, it throws; that segment is
                ' then skipped.
                mline2 = Line.CreateBound(myZeroZ(pPoint), myZeroZ(tp))
            Catch ex As Exception
                Continue For

            End Try

            ' Only the first segment that reaches this test decides the result; if its offset is
            ' not parallel to the normal either way, the method returns False.
            If nearlyequals(normVec.Normalize(), mline2.Direction, 0.001, False, False, -1) Then Return False
            If nearlyequals(normVec.Normalize(), mline2.Direction.Negate, 0.001, False, False, -1) Then Return True

            Return False


        Next
        Return False
    End Function


    ''' <summary>
    ''' Wraps a single dimension in a list, runs the list overload, and writes the element back
    ''' through ByRef. Null input returns 0, because Nothing converts to zero for an Integer.
    ''' </summary>
    Public Shared Function offsetdimtext(ByRef dimen As Dimension, Optional ByVal minOffsetUp As Boolean = True, Optional ByVal leaders As Boolean = True) As Integer

        If dimen Is Nothing Then Return Nothing
        Dim mydims As New List(Of Element)
        mydims.Add(dimen)

        Dim outint = offsetdimtext(mydims, minOffsetUp, leaders)
        dimen = mydims.First
        Return outint

    End Function


    ''' <summary>
    ''' Classifies and moves segment text for a batch of dimensions and returns how many segments
    ''' were given a move. Segments from all dimensions share one list, so neighbour tests cross
    ''' dimension boundaries in pick order.
    ''' </summary>
    Public Shared Function offsetdimtext(ByRef dims As List(Of Element), Optional ByVal minOffsetUp As Boolean = True, Optional ByVal leaders As Boolean = True) As Integer
        If dims Is Nothing OrElse dims.Count = 0 Then Return Nothing

        Dim moveCount As Integer = 0


        Dim OutMessage As String = ""

        Dim segList As New List(Of mydimseg)

        Dim stl As Boolean = False

        ' Opens its own transaction only when the caller has not, and closes it in the Finally
        ' block even if a step throws.
        If dims.First.Document.IsModifiable = False Then
            stl = True
            transStart("Move Dim Text", False)
        End If
        Try

        Dim revDim As Boolean = False

        Dim forgeUnitsType As DB.ForgeTypeId = Nothing

        getsetProjectUnits(forgeUnitsType, False)


        For Each odim As Element In dims
            Dim [dim] = TryCast(odim, Dimension)
            Dim myline = TryCast([dim].Curve, Line)
            If myline Is Nothing Then Continue For
            Dim vdim = myline.Direction
            revDim = False
            ' For a reversed dimension, the working direction is negated so that "left" and
            ' "right" follow the side where the text is read.
            If checkForReversedDimension([dim]) = True Then
                vdim = vdim.Negate
                revDim = True
            End If


            Dim thisdimtype = TryCast(myGetElement([dim].GetTypeId(), Nothing), DimensionType)
            Dim fOpts As DB.FormatOptions = thisdimtype.GetUnitsFormatOptions
            Dim forgeUnits As DB.ForgeTypeId = Nothing
            ' Text widths are converted into the dimension type's own length units when it
            ' overrides the project units, and into the project length units otherwise.
            If fOpts.UseDefault = False Then
                forgeUnits = fOpts.GetUnitTypeId
            Else
                forgeUnits = getProjUnits(SpecTypeId.Length)
            End If
            Dim forgeUnitsH As DB.ForgeTypeId = Nothing
            'not  always feet for text notes, should use the type units
            forgeUnitsH = forgeUnits

            Dim font = getFontfrmTextNoteType(thisdimtype)

            If [dim] IsNot Nothing Then
                ' Every dimension in the batch gets its leader parameter set from the leaders
                ' flag, whether or not any text moves.
                [dim].Parameter(BuiltInParameter.DIM_LEADER).Set(myAsInteger(leaders))

            End If

            Dim segments = [dim].Segments
            'reverse the segments if doing a flipped dim
            If revDim Then
                ' The segment order is reversed to match the negated direction, so list neighbours
                ' stay left-to-right along vdim.
                Dim revSegs As New DimensionSegmentArray
                For i = segments.Size - 1 To 0 Step -1
                    revSegs.Append(segments.Item(i))
                Next
                segments = revSegs
            End If

            For Each s As DimensionSegment In segments

                If s.IsTextPositionAdjustable Then
                    Dim vSVal = s.Value
                    Dim vSValue = vSVal.Value
                    'get the scale of the current view
                    Dim curscale As Double = TryCast(myGetElement([dim].OwnerViewId, Nothing), View).Scale

                    Dim vString As String = s.ValueString
                    Dim textheight As Double = Nothing

                    Dim tlength As Double = _
                        unitsNativetoProj(textLength(vString, font, curscale, textheight), Nothing, True, True, forgeUnitsH)


                    textheight = unitsNativetoProj(textheight.ToString(), Nothing, True, True, forgeUnitsH)

                    OutMessage &= "Text: " & vString & ", View Scale: " & curscale & ", Length: " & tlength & ", Height: " & textheight & vbCrLf

                    Dim myseg As New mydimseg
                    myseg.DimSegment = s
                    myseg.TextLength = tlength

                    myseg.TextLocation = s.TextPosition
                    myseg.ForgeUnits = forgeUnitsH
                    ' The fit factor is the ratio of text length to the segment value parsed from
                    ' its display string. For example, text 2.1 long on a 5 segment gives 0.42 and
                    ' fits; text 4 long gives 0.8 and does not fit.
                    Dim textF = tlength / feetToDecimalFeet(vString)

                    ' When the display unit is meters-centimeters and the value is under 1000 mm,
                    ' the string is read as millimetres if that matches the real value within
                    ' 0.01, and as centimetres otherwise. Either way the factor is reduced by 0.8.
                    If getProjectDisplayUnitType(Nothing, Nothing) = UnitTypeId.MetersCentimeters Then
                        If vSVal < mm2f(1000) Then
                            Dim vString_m = CDbl(vString) / 1000
                            Dim vString_ir = unitsProjtoNative(vString_m, Nothing)
                            If nearlyequals(vSVal.Value, CDbl(vString_ir), 0.01) Then
                                textF = (tlength / (CDbl(vString) / 1000)) * 0.8
                            Else
                                textF = (tlength / (CDbl(vString) / 100)) * 0.8
                            End If
                        End If
                    End If


                    myseg.TextFitFactor = textF
                    If textF < 0.7 Then
                        myseg.Fits = mydimseg.DimTextFits.Fits
                    Else
                        myseg.Fits = mydimseg.DimTextFits.DoesNotFit
                    End If
                    myseg.TextHeight = textheight
                    ' The text position is reset before it is recorded, so every later shift
                    ' starts from the default position and earlier manual moves are discarded.
                    myseg.DimSegment.ResetTextPosition()
                    myseg.Direction = vdim
                    myseg.TextLocation = s.TextPosition
                    segList.Add(myseg)

                End If
            Next


        Next

        ' Links each record to the fit state of its list neighbours. Ends of the list are marked
        ' DoesNotExist, which later pushes end text outward.
        For index = 0 To segList.Count - 1
            Dim thisseg = segList.Item(index)
            If index = 0 Then thisseg.PreviousFits = mydimseg.DimTextFits.DoesNotExist
            If index = segList.Count - 1 Then thisseg.NextFits = mydimseg.DimTextFits.DoesNotExist

            If index - 1 > -1 Then thisseg.PreviousFits = segList.Item(index - 1).Fits
            If index + 1 < segList.Count Then thisseg.NextFits = segList.Item(index + 1).Fits

        Next

        ' Flags a record when the two records before it, or the two after it, both fail to fit.
        ' These flags choose between a single stack and a double stack.
        For index = 0 To segList.Count - 1
            Dim thisseg = segList.Item(index)
            If index >= 2 AndAlso
                segList.Item(index - 1).Fits = mydimseg.DimTextFits.DoesNotFit AndAlso
                segList.Item(index - 2).Fits = mydimseg.DimTextFits.DoesNotFit Then
                thisseg.PreviousFitFailsMulti = True
            End If
            If index <= segList.Count - 3 AndAlso
                segList.Item(index + 1).Fits = mydimseg.DimTextFits.DoesNotFit AndAlso
                segList.Item(index + 2).Fits = mydimseg.DimTextFits.DoesNotFit Then
                thisseg.NextFitFailsMulti = True
            End If

        Next
        ' Picks one move per non-fitting segment, in priority order: a fitting next neighbour,
        ' then a fitting previous neighbour, then the list ends, then the multi-failure flags.
        For Each s As mydimseg In segList

            Dim sloc = segList.IndexOf(s)
            If s.Fits = mydimseg.DimTextFits.Fits Then Continue For

            If s.NextFits = mydimseg.DimTextFits.Fits Then
                If moveCount = 0 Then
                    If sloc <= segList.Count - 2 Then
                        ' When the next segment's text uses under 0.35 of its length, there is
                        ' room to spill right. Otherwise, the first segment in the list spills
                        ' left and any other segment spills right.
                        If segList.Item(sloc + 1).TextFitFactor < 0.35 Then
                            s.TextMoveRequired = mydimseg.TextMoveNeeded.Right
                        Else
                            If sloc = 0 Then
                                s.TextMoveRequired = mydimseg.TextMoveNeeded.Left
                            Else
                                If minOffsetUp = False Then
                                    s.TextMoveRequired = mydimseg.TextMoveNeeded.Right
                                Else
                                    s.TextMoveRequired = mydimseg.TextMoveNeeded.Right
                                End If
                            End If

                        End If
                    End If
                Else
                    s.TextMoveRequired = mydimseg.TextMoveNeeded.Right
                End If
                Continue For

            End If

            If s.PreviousFits = mydimseg.DimTextFits.Fits Then
                If moveCount = 0 Then
                    ' A roomy previous segment takes this text on the left unless the segment two
                    ' back is already moving right into the same gap. At index 1, no move is
                    ' assigned and the record stays at None.
                    If segList.Item(sloc - 1).TextFitFactor < 0.35 Then
                        If sloc >= 2 Then
                            If segList.Item(sloc - 2).TextMoveRequired <> mydimseg.TextMoveNeeded.Right Then
                                s.TextMoveRequired = mydimseg.TextMoveNeeded.Left
                            Else
                                s.TextMoveRequired = mydimseg.TextMoveNeeded.Right
                            End If
                        End If
                    Else
                        ' The last segment in the list spills right, outside the dimension; any
                        ' other segment spills left toward its fitting previous neighbour.
                        If sloc = segList.Count - 1 Then
                            s.TextMoveRequired = mydimseg.TextMoveNeeded.Right
                        Else
                            If minOffsetUp = False Then
                                s.TextMoveRequired = mydimseg.TextMoveNeeded.Left
                            Else
                                s.TextMoveRequired = mydimseg.TextMoveNeeded.Left
                            End If
                        End If
                    End If

                Else
                    s.TextMoveRequired = mydimseg.TextMoveNeeded.Left
                End If
                Continue For

            End If

            If s.PreviousFits = mydimseg.DimTextFits.DoesNotExist Then
                s.TextMoveRequired = mydimseg.TextMoveNeeded.Left
                Continue For
            End If
            If s.NextFits = mydimseg.DimTextFits.DoesNotExist Then
                s.TextMoveRequired = mydimseg.TextMoveNeeded.Right
                Continue For
            End If

            ' A misfit with no run of two misfits on either side is only lifted one level.
            If s.NextFitFailsMulti = False And s.PreviousFitFailsMulti = False Then
                s.TextMoveRequired = mydimseg.TextMoveNeeded.Up
                Continue For
            End If

            If s.NextFitFailsMulti = True And s.PreviousFitFailsMulti = True Then
                s.TextMoveRequired = mydimseg.TextMoveNeeded.DoubleUp
                Continue For
            End If
            If s.NextFitFailsMulti = True And s.PreviousFitFailsMulti = False Then
                s.TextMoveRequired = mydimseg.TextMoveNeeded.DoubleUpLeft
                Continue For
            End If
            If s.NextFitFailsMulti = False And s.PreviousFitFailsMulti = True Then
                s.TextMoveRequired = mydimseg.TextMoveNeeded.DoubleUpRight
                Continue For
            End If


        Next


        ' topOrBot is 0 when minOffsetUp is True, so single moves stay on the dimension line and
        ' double moves rise one text height. When it is False, every move adds one extra level.
        Dim topOrBot As Integer = 0
        If minOffsetUp = False Then
            topOrBot = 1
        End If

        For Each s As mydimseg In segList
            If s.TextMoveRequired = _
                mydimseg.TextMoveNeeded.None Then Continue For

            ' Counted before the Select; an Up segment that is then skipped by the 0.9 test still
            ' adds to the total.
            moveCount += 1

            ' The sideways shift is half the segment plus the text length, which clears the text
            ' past the segment end. For example, a 2 ft segment with 1.5 ft text moves 2.5 ft from
            ' its centred position.
            Dim DimConst As Double = (s.DimSegment.Value / 2) + CDbl(unitsProjtoNative(s.TextLength, s.ForgeUnits))
            ' One vertical level is 1.25 text heights along the vector that vectorNormal returns
            ' for the direction.
            Dim VertConst As Double = unitsProjtoNative(s.TextHeight * 1.25, s.ForgeUnits)

            Dim normVec As XYZ = vectorNormal(s.Direction).Multiply(VertConst)
            Dim d As XYZ = s.Direction.Multiply(DimConst)

            Select Case s.TextMoveRequired
                Case mydimseg.TextMoveNeeded.Left
                    s.TextShift = _
                    normVec.Multiply(topOrBot).Subtract(d)
                Case mydimseg.TextMoveNeeded.Right
                    s.TextShift = _
                    normVec.Multiply(topOrBot).Add(d)
                Case mydimseg.TextMoveNeeded.Up
                    ' Up only moves text whose factor is above 0.9; with minOffsetUp True, the
                    ' shift it would apply is zero anyway.
                    If s.TextFitFactor <= 0.9 Then Continue For
                    s.TextShift = _
                                (normVec.Multiply(topOrBot))
                Case mydimseg.TextMoveNeeded.DoubleUpLeft
                    s.TextShift = _
                    normVec.Multiply(topOrBot + 1).Subtract(d)
                Case mydimseg.TextMoveNeeded.DoubleUpRight
                    s.TextShift = _
                    normVec.Multiply(topOrBot + 1).Add(d)
                Case mydimseg.TextMoveNeeded.DoubleUp
                    ' A double stack rises an extra level only for text well over the segment
                    ' length (factor above 0.9).
                    If s.TextFitFactor > 0.9 Then
                        s.TextShift = _
                        normVec.Multiply(topOrBot + 1)
                    Else
                        s.TextShift = _
                        normVec.Multiply(topOrBot)
                    End If
            End Select

            ' TextLocation holds the reset position from the classification pass, so the shift is
            ' applied from the default position rather than added to itself.
            s.DimSegment.TextPosition = s.TextLocation.Add(s.TextShift)


        Next


        Finally
            If stl Then
                transStop(True, False, False)
            End If
        End Try

        Return moveCount


    End Function


    ''' <summary>
    ''' Builds a System.Drawing font that matches the dimension type's text settings. The size in
    ''' feet is converted to inches by multiplying by 12 and then enlarged 100 times for measuring,
    ''' which textLength later undoes.
    ''' </summary>
    Public Shared Function getFontfrmTextNoteType(tnotetype As DB.DimensionType) As System.Drawing.Font
        If tnotetype Is Nothing Then Return Nothing
        Dim fontname As String = tnotetype.Parameter(BuiltInParameter.TEXT_FONT).AsString
        Dim fontsize As Double = tnotetype.Parameter(BuiltInParameter.TEXT_SIZE).AsDouble * 12
        Dim fontbold As Boolean = tnotetype.Parameter(BuiltInParameter.TEXT_STYLE_BOLD).AsInteger <> 0
        Dim fontitalic As Boolean = tnotetype.Parameter(BuiltInParameter.TEXT_STYLE_ITALIC).AsInteger <> 0
        Dim fontunderline As Boolean = tnotetype.Parameter(BuiltInParameter.TEXT_STYLE_UNDERLINE).AsInteger <> 0
        Dim wif As Double = tnotetype.Parameter(BuiltInParameter.TEXT_WIDTH_SCALE).AsDouble

        Dim fstyle As FontStyle = FontStyle.Regular

        If fontitalic Then
            ' The FontStyle values are separate bit flags, so adding each enabled style once
            ' combines them the same way as Or.
            fstyle += FontStyle.Italic
        End If

        If fontbold Then
            fstyle += FontStyle.Bold
        End If

        If fontunderline Then
            fstyle += FontStyle.Underline
        End If

        ' The width scale read into wif is not applied, so the measured width assumes a width
        ' factor of 1.
        Return New System.Drawing.Font(fontname, fontsize * 100, fstyle, GraphicsUnit.Inch)

    End Function

    ''' <summary>
    ''' Returns the model-space length of a string and passes its height back through ByRef
    ''' textHeight. The measurement is divided by 12 and by 100 to undo the font scaling, padded by
    ''' 1.25, and scaled by viewScale/100. For example, 600 measured units at scale 50 give
    ''' 600/1200×1.25×0.5 = 0.3125.
    ''' </summary>
    Public Shared Function textLength(ByVal textstr As String, fnt As System.Drawing.Font, Optional ByVal viewScale As Double = 100.0,
                                      Optional ByRef textHeight As Double = Nothing) As Double

        Dim i As Integer = 0

        Dim cx = textstr.Length - 1
        Dim myc = textstr(i)
        ' A hidden form's button supplies a Graphics object, and both are disposed when the Using
        ' blocks end.
        Using tpress As New dimDummyForm

        Using g As System.Drawing.Graphics = tpress.cmdOK.CreateGraphics

        If String.IsNullOrWhiteSpace(textstr) Then Return Nothing

        Dim height = New Double
        Dim myLength = measWidth(g, textstr, fnt, height)
        Dim mylengthF As Double = myLength / 12 / 100 * 1.25
        height = height / 12 / 100 * 1.25

        textHeight = height * (viewScale / 100)
        Return mylengthF * (viewScale / 100)
        End Using
        End Using

    End Function

    ''' <summary>
    ''' Measures the string's drawn bounds with character ranges inside a 10000 by 10000 box. It
    ''' adds 1 to the right and bottom edges and returns them as Integer width and height in the
    ''' Graphics object's page units.
    ''' </summary>
    Public Shared Function measWidth(ByVal graphics As System.Drawing.Graphics, ByVal text As String, ByVal font As System.Drawing.Font, Optional ByRef height As Integer = Nothing) As Integer

        Dim stringFormat As New System.Drawing.StringFormat()

        Dim layoutBounds As New System.Drawing.RectangleF(0, 0, 10000, 10000)

        Dim ranges As System.Drawing.CharacterRange() = New System.Drawing.CharacterRange() {New System.Drawing.CharacterRange(0, text.Length)}
        Dim regions As System.Drawing.Region() = New System.Drawing.Region(0) {}

        stringFormat.SetMeasurableCharacterRanges(ranges)

        Dim bounds As System.Drawing.RectangleF = graphics.MeasureCharacterRanges(text, _
                    font, layoutBounds, stringFormat)(0).GetBounds(graphics)
        height = bounds.Bottom + 1
        Return bounds.Right + 1

    End Function

    ''' <summary>
    ''' Prompts for several elements, allowing only those the linear-dimension filter accepts. If
    ''' the user cancels, Nothing is returned, which ends the loop in Execute.
    ''' </summary>
    Public Shared Function pickDimsLinear(Optional ByVal mes1 As String = "Select elements", Optional ByVal localdoc As Document = Nothing) As List(Of Reference)
        Dim myrefs As IList(Of Reference) = Nothing
        ' Falls back to the active document when no document is given, and wraps it in a new
        ' UIDocument to reach the selection.
        If localdoc Is Nothing Then localdoc = MYactiveDoc.doc
        Dim mdoc = New UIDocument(localdoc)
        Try
            myrefs = mdoc.Selection.PickObjects(Selection.ObjectType.Element, New dimensionLinearSelectionFilter, mes1)
        Catch ex As Exceptions.OperationCanceledException
            Return Nothing
        End Try
        Return myrefs
    End Function


End Class


''' <summary>
''' Holds the working state that offsetdimtext keeps for one dimension segment: its measured text
''' size, its fit state and its neighbours' fit states, and the move and shift chosen for its text.
''' </summary>
Public Class mydimseg


    ''' <summary>
    ''' DoesNotExist marks a missing neighbour at either end of the segment list, not a segment's
    ''' own state.
    ''' </summary>
    Public Enum DimTextFits
        Fits
        DoesNotFit
        DoesNotExist
    End Enum
    ''' <summary>
    ''' Each value names a shift direction relative to the dimension direction; the Double values
    ''' add one level of vertical offset.
    ''' </summary>
    Public Enum TextMoveNeeded
        None
        Left
        Up
        Right
        DoubleUpLeft
        DoubleUp
        DoubleUpRight
    End Enum

    Public Property DimSegment As DimensionSegment

    Public Property Direction As xyz

    Public Property TextLength As Double

    ''' <summary>
    ''' The ratio of text length to segment value; under 0.7 counts as fitting, and 0.35 and 0.9 are
    ''' the other thresholds used.
    ''' </summary>
    Public Property TextFitFactor As Double
    Public Property PreviousFits As DimTextFits
    Public Property PreviousFitFailsMulti As Boolean = False
    Public Property NextFits As DimTextFits
    Public Property NextFitFailsMulti As Boolean = False

    Public Property Fits As DimTextFits
    Public Property TextHeight As Double
    ''' <summary>
    ''' Holds the position after ResetTextPosition, the base that TextShift is added to.
    ''' </summary>
    Public Property TextLocation As XYZ
    Public Property TextShift As xyz
    Public Property TextMoveRequired As TextMoveNeeded

    ''' <summary>
    ''' The unit that TextLength and TextHeight are stored in, used to convert them back to internal
    ''' units before moving the text.
    ''' </summary>
    Public Property ForgeUnits As Autodesk.Revit.DB.ForgeTypeId = Nothing
End Class
