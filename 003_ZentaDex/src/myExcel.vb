' Holds a colour in several notations and describes spreadsheet cells (position, size, font, fill,
' borders) for use with Revit colours and categories. myColour is filled from one source form: an
' Excel-style packed integer, RGB bytes, HSL fractions, a hex string, a Revit colour, or a hex
' string plus a tint. convert() then derives the other forms, and reading sysColor runs it first.
' myCellSkipBorder, myCellBorder and myCellFormat carry per-cell data. myCellFormat resolves its
' font and fill by matching its FontID and FillID against the shared drawExcel.ssFontList and
' drawExcel.ssFillList.
Imports Autodesk.Revit.UI.Events
Imports DocumentFormat.OpenXml.Spreadsheet

''' <summary> RGB with light angle</summary>
Public Class myColour
    ''' <summary>
    ''' Red sits in the low byte and Blue in the high byte. For example, Red 3, Green 2, Blue 1
    ''' gives 3 + 512 + 65536 = 66051. The setter unpacks through Int2RGB, which assigns the Red,
    ''' Green and Blue properties and so sets isRGB.
    ''' </summary>
    Public Property EightBitInteger As Integer
        ' Get the excel formatted integer
        Get
            Return Red + Green * 256 + Blue * 256 * 256
        End Get
        Set(value As Integer)
            ' Save read-variables
            Int2RGB(value)
            lEightBitColour = value
        End Set
    End Property

    '   2^8^2 = 65536
    '   2^8^1 = 256
    '   2^8^0 = 1
    Public Sub Int2RGB(ICol As Integer)
        ' Unpacks from the high byte down. For 66051, Rem2 = 66051 \ 65536 = 1 (blue), Rem3 = 515,
        ' Rem1 = 515 \ 256 = 2 (green), and Rem3 = 515 - 512 = 3 (red), which round-trips through
        ' EightBitInteger.
        Dim Rem1 As Integer
        Dim Rem2 As Integer
        Dim Rem3 As Integer
        Rem1 = ICol
        Rem2 = Rem1 \ 65536
        Rem3 = Rem1 - (Rem2 * 256 * 256)
        Rem1 = Rem3 \ 256
        Rem3 = Rem3 - (Rem1 * 256)
        ' CByte throws an OverflowException when a component leaves 0..255. For example, an input
        ' of 16777216 or more makes Rem2, and so Blue, at least 256.
        Red = CByte(Rem3)
        Green = CByte(Rem1)
        Blue = CByte(Rem2)
    End Sub

    Private lEightBitColour As Integer

    ''' <summary>
    ''' Each source flag is set by its own property setters, and convert() never clears any of them.
    ''' convert() tests them in the fixed order RGB, HSL, Hex, Revit, Tint, so the first flag that
    ''' is true picks the source form.
    ''' </summary>
    Public isHSL As Boolean = False
    Public Property Hue As Double
        ' Get and Set hue angle
        Get
            Return lHue
        End Get
        Set(value As Double)
            lHue = value
            isHSL = True
        End Set
    End Property
    Public Property Saturation As Double
        ' Get and Set saturation
        Get
            Return lSaturation
        End Get
        Set(value As Double)
            lSaturation = value
            isHSL = True
        End Set
    End Property
    Public Property Lightness As Double
        ' Get and Set lightness
        Get
            Return lLightness
        End Get
        Set(value As Double)
            lLightness = value
            lLightnessPreTint = value
            isHSL = True
        End Set
    End Property
    Public isRGB As Boolean = False
    Public Property Red As Byte
        ' Get and set red
        Get
            Return lRed
        End Get
        Set(value As Byte)
            lRed = value
            isRGB = True
        End Set
    End Property
    Public Property Green As Byte
        ' Get And set green
        Get
            Return lGreen
        End Get
        Set(value As Byte)
            lGreen = value
            isRGB = True
        End Set
    End Property
    Public Property Blue As Byte
        ' Get And set blue
        Get
            Return lBlue
        End Get
        Set(value As Byte)
            lBlue = value
            isRGB = True
        End Set
    End Property
    Public ReadOnly Property RGB As Integer()
        ' Get red green blue
        Get
            ' Builds a new array from the current bytes on every read; it does not run convert(),
            ' so it may lag behind HSL or hex input.
            Return New Integer() {Red, Green, Blue}
        End Get
    End Property
    Public isHex As Boolean = False
    Private lHex As String
    Private lHexPreTint As String
    ''' <summary>
    ''' Stored without a leading "#". lHexPreTint keeps the value as set, so each tint pass starts
    ''' from it rather than from a hex string an earlier pass already tinted.
    ''' </summary>
    Public Property Hex As String
        Get
            Return lHex
        End Get
        Set(value As String)
            lHex = value
            lHexPreTint = value
            isHex = True
        End Set
    End Property

    Public ReadOnly Property sysColor As System.Drawing.Color
        Get
            ' The getter has side effects: convert() rewrites the derived forms before the bytes
            ' are read.
            convert()
            Return System.Drawing.Color.FromArgb(Red, Green, Blue)
        End Get
    End Property

    Public isTinted As Boolean = False
    Private lTint As Double = 0.0
    Public Property Tint As Double
        ' Get and set a tint value (negative for darker and positive for lighter)
        Get
            Return lTint
        End Get
        Set(value As Double)
            ' isHex is cleared because convert() tests isHex before isTinted. The tint branch runs
            ' only when the RGB, HSL, Hex and Revit flags are all false, so Hex must be set before
            ' Tint.
            lTint = value
            isTinted = True
            isHex = False
        End Set
    End Property

    Public isRevitColour As Boolean = False
    Private lRevitColour As Autodesk.Revit.DB.Color
    Public Property RevitColour As Autodesk.Revit.DB.Color
        Get
            Return lRevitColour
        End Get
        Set(value As Autodesk.Revit.DB.Color)
            lRevitColour = value
            isRevitColour = True
        End Set
    End Property

    Private lLightnessPreTint As Double
    Public Sub convert()
        ' Derived values are written to the backing fields, not through the property setters, so
        ' no other source flag is raised and repeated calls keep taking the same branch.
        If isRGB = True Then
            ' Convert from RGB
            Call RGBtoHSL()
            Call RGB2HTMLHex()
            ' Every branch except the Revit one rebuilds lRevitColour from the final bytes.
            lRevitColour = New Autodesk.Revit.DB.Color(Red, Green, Blue)
        ElseIf isHSL = True Then
            ' Convert from Hue, Saturation, Luminosity
            Call HSLtoRGB()
            Call RGB2HTMLHex()
            lRevitColour = New Autodesk.Revit.DB.Color(Red, Green, Blue)
        ElseIf isHex = True Then
            ' Convert from an HTML notation (no "#" first and six possible digits) e.g. 00FF00
            Call htmlHex2RGB()
            Call RGBtoHSL()
            lRevitColour = New Autodesk.Revit.DB.Color(Red, Green, Blue)
        ElseIf isRevitColour = True Then
            ' Convert from Revit colour
            lRed = lRevitColour.Red
            lGreen = lRevitColour.Green
            lBlue = lRevitColour.Blue
            Call RGBtoHSL() ' Need to be converting both ways for the tint command to work
            Call RGB2HTMLHex()
        ElseIf isTinted = True Then
            ' Darken or lighten a HTML hex colour code
            lHex = lHexPreTint
            Call htmlHex2RGB()
            Call RGBtoHSL()
            lLightnessPreTint = lLightness
            ' Tint scales only the lightness. With lightness 0.5, a tint of -0.25 gives 0.5 * 0.75
            ' = 0.375. A tint of 0.25 gives 0.5 * 0.75 + 0.25 = 0.625, because the last term
            ' reduces to the tint itself.
            If lTint < 0.0 Then
                ' Closer to black
                lLightness = (lLightnessPreTint * (1.0 + lTint))
            ElseIf lTint > 0.0 Then
                ' Closer to white
                lLightness = (lLightnessPreTint * (1.0 - lTint)) + (1.0 - (1.0 * (1.0 - lTint)))
            ElseIf lTint = 0.0 Then
                ' A zero tint keeps RGB and HSL as read from hex and builds the Revit colour
                ' from them.
                lRevitColour = New Autodesk.Revit.DB.Color(Red, Green, Blue)
                Return
            End If
            ' Hue and saturation are kept from the untinted colour, so only the lightness change
            ' reaches the new bytes and hex.
            Call HSLtoRGB()
            Call RGB2HTMLHex()
            lRevitColour = New Autodesk.Revit.DB.Color(Red, Green, Blue)
        End If
    End Sub

    Private lHue As Double
    Private lSaturation As Double
    Private lLightness As Double
    Private lRed As Byte
    Private lGreen As Byte
    Private lBlue As Byte

    Public Function htmlHex2RGB() ' Convert from web (HTML) hex into the RGB colors.
        ' Puts back the "#" that Hex omits; System.Drawing.ColorTranslator.FromHtml then parses
        ' the text once per channel.
        lRed = System.Drawing.ColorTranslator.FromHtml("#" & lHex).R
        lGreen = System.Drawing.ColorTranslator.FromHtml("#" & lHex).G
        lBlue = System.Drawing.ColorTranslator.FromHtml("#" & lHex).B

    End Function
    Public Sub RGB2HTMLHex() ' Convert RGB to Web (HTML) hex value
        Dim dummy As System.Drawing.Color = System.Drawing.Color.FromArgb(CInt(lRed), CInt(lGreen), CInt(lBlue))
        ' Strips the "#" so the stored value matches the form Hex expects and htmlHex2RGB can read
        ' it back.
        lHex = System.Drawing.ColorTranslator.ToHtml(dummy).TrimStart("#"c)
    End Sub

    Public Sub HSLtoRGB() ' Convert HSL (Hue, Saturation, Luminosity) to RGB colours (this is for Revit - System Drawing HSL values are different)
        ' No saturation gives a grey
        If lSaturation = 0 Then
            lRed = CByte(255 * lLightness)
            lGreen = CByte(255 * lLightness)
            lBlue = CByte(255 * lLightness)
            Exit Sub
        End If
        Dim nTemp1 As Double
        Dim nTemp2 As Double
        ' nTemp2 is the upper channel level and nTemp1 the lower. For lightness 0.25 and
        ' saturation 1, nTemp2 = 0.25 * 2 = 0.5 and nTemp1 = 0.5 - 0.5 = 0.
        If (lLightness < 0.5) Then
            nTemp2 = lLightness * (1 + lSaturation)
        Else
            nTemp2 = (lLightness + lSaturation) - (lSaturation * lLightness)
        End If
        nTemp1 = 2 * lLightness - nTemp2
        ' Red, green and blue sample the hue at +1/3, 0 and -1/3 of a turn. With hue 0 and the
        ' values above, this gives 0.5, 0 and 0, so the bytes are (128, 0, 0).
        lRed = CByte(255 * Hue_2_RGB(nTemp1, nTemp2, lHue + (1.0 / 3.0)))
        lGreen = CByte(255 * Hue_2_RGB(nTemp1, nTemp2, lHue))
        lBlue = CByte(255 * Hue_2_RGB(nTemp1, nTemp2, lHue - (1 / 3)))
    End Sub
    Public Function Hue_2_RGB(ByVal v1 As Double, ByVal v2 As Double, ByVal vH As Double) As Double 'Function to convert hue to RGB, accepts values from 0 to 1 and outputs the red, green or blue portion
        ' Wraps vH only once, so it expects values from -1 to 2; the offsets of ±1/3 on a hue in
        ' 0..1 stay inside that range.
        If vH < 0 Then vH += 1
        If vH > 1 Then vH -= 1
        ' This is a piecewise ramp. It rises from v1 towards v2 below 1/6, holds at v2 up to 1/2,
        ' falls back to v1 up to 2/3, and stays at v1 after that.
        If 6 * vH < 1 Then Return (v1 + (v2 - v1) * 6 * vH)
        If 2 * vH < 1 Then Return v2
        If 3 * vH < 2 Then Return (v1 + (v2 - v1) * ((2.0 / 3.0) - vH) * 6)
        Return v1
    End Function ' Hue_2_RGB = Function
    Public Sub RGBtoHSL() ' Convert RGB colours to HSL (Hue, Saturation, Luminosity) (although, this is for Revit RGB values are different)
        ' Reads the bytes through the properties but writes the results to the backing fields, so
        ' neither isRGB nor isHSL changes here.
        Dim redByte As Byte = Red
        Dim greenByte As Byte = Green
        Dim blueByte As Byte = Blue
        Dim num1 As Double = (CDbl(redByte) / 255.0)
        Dim num2 As Double = (CDbl(greenByte) / 255.0)
        Dim num3 As Double = (CDbl(blueByte) / 255.0)
        Dim num4 As Double = Math.Min(num1, num2)
        num4 = Math.Min(num4, num3)
        Dim num5 As Double = Math.Max(num1, num2)
        num5 = Math.Max(num5, num3)
        Dim num6 As Double = num5 - num4
        ' Lightness is the midpoint of the largest and smallest channel, each scaled to 0..1.
        Dim lightValue As Double = (num5 + num4) / 2.0
        Dim hueValue As Double
        Dim satValue As Double
        ' Equal channels mean a grey, which has no hue or saturation.
        If num6 = 0.0 Then
            hueValue = 0.0
            satValue = 0.0
        Else
            If lightValue < 0.5 Then
                satValue = num6 / (num5 + num4)
            Else
                satValue = num6 / (2.0 - num5 - num4)
            End If
            ' Worked for pure red (255, 0, 0). num5 = 1, num4 = 0, num6 = 1, lightness 0.5, and
            ' saturation 1 / (2 - 1) = 1. num7 = 0.5 while num8 and num9 = 2/3, so hue = num9 -
            ' num8 = 0.
            Dim num7 As Double = (((num5 - num1) / 6.0) + (num6 / 2.0)) / num6
            Dim num8 As Double = (((num5 - num2) / 6.0) + (num6 / 2.0)) / num6
            Dim num9 As Double = (((num5 - num3) / 6.0) + (num6 / 2.0)) / num6
            ' When two channels tie for the maximum, red is checked first, then green.
            If num1 = num5 Then
                hueValue = num9 - num8
            ElseIf num2 = num5 Then
                hueValue = (1.0 / 3.0) + num7 - num9
            ElseIf num3 = num5 Then
                hueValue = (2.0 / 3.0) + num8 - num7
            End If
            ' Wraps the hue into 0..1, a fraction of a full turn rather than degrees, which is the
            ' range Hue_2_RGB expects.
            If hueValue < 0.0 Then
                hueValue += 1.0
            End If
            If hueValue > 1.0 Then
                hueValue -= 1.0
            End If
        End If
        lHue = hueValue
        lSaturation = satValue
        lLightness = lightValue
    End Sub
End Class

''' <summary>
''' Marks one cell whose border overlaps a run of cells. Setting either column bound marks the
''' border horizontal and setting either row bound marks it vertical; the field defaults leave both
''' flags false.
''' </summary>
Public Class myCellSkipBorder
    ''' <summary>Excel reference of cell that needs an overlapping border</summary>
    Public Property CellReference As String = ""

    ''' <summary>Does this border move vertically</summary>
    Public Property IsVertical As Boolean = False

    ''' <summary>Does this border move horizontally</summary>
    Public Property IsHorizontal As Boolean = False

    ''' <summary>Column Number of cell - A = 1</summary>
    Public Property Column As UInt32 = 0
    ''' <summary>Row Number of cell - 1 = 1</summary>
    Public Property Row As UInt32 = 0

    ''' <summary>First column of the horizontal border</summary>
    Public Property ColumnFrom As UInt32
        Get
            Return pFromCol
        End Get
        Set(value As UInt32)
            ' The flag is raised on any assignment, including 0.
            pFromCol = value
            IsHorizontal = True
        End Set
    End Property
    Dim pFromCol As UInt32 = 0
    ''' <summary>Last column of the horizontal border</summary>
    Public Property ColumnTo As UInt32
        Get
            Return pToCol
        End Get
        Set(value As UInt32)
            pToCol = value
            IsHorizontal = True
        End Set
    End Property
    Dim pToCol As UInt32 = 0
    ''' <summary>First row of the vertical border</summary>
    Public Property RowFrom As UInt32
        Get
            Return pFrmRow
        End Get
        Set(value As UInt32)
            pFrmRow = value
            IsVertical = True
        End Set
    End Property
    Dim pFrmRow As UInt32 = 0
    ''' <summary>Last row of the vertical border</summary>
    Public Property RowTo As UInt32
        Get
            Return pToRow
        End Get
        Set(value As UInt32)
            pToRow = value
            IsVertical = True
        End Set
    End Property
    Dim pToRow As UInt32 = 0

End Class

''' <summary>
''' Wraps one OpenXML Border and exposes its four sides. Missing colours fall back to black, and
''' each side can carry a Revit category used as its line style.
''' </summary>
Public Class myCellBorder
    Public Property Border As DocumentFormat.OpenXml.Spreadsheet.Border
    Public Property Index As Integer = 0

    ''' <summary>Category to use as a style for a line</summary>
    Public Property bottomCat As Autodesk.Revit.DB.Category
    ''' <summary>Category to use as a style for a line</summary>
    Public Property topCat As Autodesk.Revit.DB.Category
    ''' <summary>Category to use as a style for a line</summary>
    Public Property leftCat As Autodesk.Revit.DB.Category
    ''' <summary>Category to use as a style for a line</summary>
    Public Property rightCat As Autodesk.Revit.DB.Category

    ''' <summary>
    ''' Matches only the exact lowercase names "left", "right", "bottom" and "top"; any other name
    ''' falls through and returns Nothing.
    ''' </summary>
    Public Function getColor(borderName) As DocumentFormat.OpenXml.Spreadsheet.Color
        Select Case borderName
            Case "left"
                Return Me.Border.LeftBorder.Color
            Case "right"
                Return Me.Border.RightBorder.Color
            Case "bottom"
                Return Me.Border.BottomBorder.Color
            Case "top"
                Return Me.Border.TopBorder.Color
        End Select

    End Function

    ''' <summary>
    ''' Returns the border style enumeration value as text, using the same four side names as
    ''' getColor.
    ''' </summary>
    Public Function getStyle(borderName) As String
        Select Case borderName
            Case "left"
                Return Me.Border.LeftBorder.Style.Value.ToString
            Case "right"
                Return Me.Border.RightBorder.Style.Value.ToString
            Case "bottom"
                Return Me.Border.BottomBorder.Style.Value.ToString
            Case "top"
                Return Me.Border.TopBorder.Style.Value.ToString
        End Select

    End Function

    Public ReadOnly Property LeftColorRGB As Integer()
        Get
            ' Falls back to black when the side has no colour element or the colour carries no Rgb
            ' attribute. The Rgb text is handed to ExcelUtils.htmlHex2RGB with ":" as its second
            ' argument.
            If Not Me.LeftColor Is Nothing AndAlso Not Me.LeftColor.Rgb Is Nothing Then
                Return ExcelUtils.htmlHex2RGB(Me.LeftColor.Rgb.Value, ":")
            Else
                Return DefaultColorRGB
            End If
        End Get
    End Property
    Public ReadOnly Property DefaultColorRGB As Integer()
        Get
            ' A new array on each read, so callers cannot change the default for later reads.
            Return {0, 0, 0}
        End Get
    End Property
    Public ReadOnly Property DefaultColor As Autodesk.Revit.DB.Color
        Get
            Return New Autodesk.Revit.DB.Color(0, 0, 0)
        End Get
    End Property
    Public ReadOnly Property RightColorRGB As Integer()
        Get
            If Not Me.rightColor Is Nothing AndAlso Not Me.rightColor.Rgb Is Nothing Then
                Return ExcelUtils.htmlHex2RGB(Me.rightColor.Rgb.Value, ":")
            Else
                Return DefaultColorRGB
            End If
        End Get
    End Property
    Public ReadOnly Property BottomColorRGB As Integer()
        Get
            If Not Me.bottomColor Is Nothing AndAlso Not Me.bottomColor.Rgb Is Nothing Then
                Return ExcelUtils.htmlHex2RGB(Me.bottomColor.Rgb.Value, ":")
            Else
                Return DefaultColorRGB
            End If
        End Get
    End Property
    Public ReadOnly Property topColorRGB As Integer()
        Get
            If Not Me.topColor Is Nothing AndAlso Not Me.topColor.Rgb Is Nothing Then
                Return ExcelUtils.htmlHex2RGB(Me.topColor.Rgb.Value, ":")
            Else
                Return DefaultColorRGB
            End If
        End Get
    End Property

    Public ReadOnly Property LeftColor As DocumentFormat.OpenXml.Spreadsheet.Color
        Get
            Return Me.Border.LeftBorder.Color
        End Get
    End Property
    Public ReadOnly Property LeftStyle As String
        Get
            ' Returns Nothing when the side has no style attribute; rightStyle, bottomStyle and
            ' topStyle do the same for their sides.
            If Me.Border.LeftBorder.Style IsNot Nothing Then
                Return Me.Border.LeftBorder.Style.Value.ToString
            End If
        End Get
    End Property
    Public ReadOnly Property rightColor As DocumentFormat.OpenXml.Spreadsheet.Color
        Get
            Return Me.Border.RightBorder.Color
        End Get
    End Property
    Public ReadOnly Property rightStyle As String
        Get
            If Me.Border.RightBorder.Style IsNot Nothing Then
                Return Me.Border.RightBorder.Style.Value.ToString
            End If
        End Get
    End Property
    Public ReadOnly Property bottomColor As DocumentFormat.OpenXml.Spreadsheet.Color
        Get
            Return Me.Border.BottomBorder.Color
        End Get
    End Property
    Public ReadOnly Property bottomStyle As String
        Get
            If Me.Border.BottomBorder.Style IsNot Nothing Then
                Return Me.Border.BottomBorder.Style.Value.ToString
            End If
        End Get
    End Property
    Public ReadOnly Property topColor As DocumentFormat.OpenXml.Spreadsheet.Color
        Get
            Return Me.Border.TopBorder.Color
        End Get
    End Property
    Public ReadOnly Property topStyle As String
        Get
            If Me.Border.TopBorder.Style IsNot Nothing Then
                Return Me.Border.TopBorder.Style.Value.ToString
            End If
        End Get
    End Property
End Class
''' <summary>
''' Per-cell record of position, size, merge state, font, fill, alignment and value. Font and Fill
''' look up the shared style lists on every read.
''' </summary>
Public Class myCellFormat
    Public Property Cell As DocumentFormat.OpenXml.Spreadsheet.Cell = Nothing
    Public Property LastMergedCell As DocumentFormat.OpenXml.Spreadsheet.Cell
    Public Property ApplyBorder As Boolean = False
    Public Property BorderId As UInt32
    Public Property BorderIdMerged As UInt32
    Public Property PosX As Double
        Get
            Return _PosX
        End Get
        Set(value As Double)
            _PosX = value
        End Set
    End Property
    Dim _PosX As Double = 0
    Public Property PosY As Double
        Get
            Return _PosY
        End Get
        Set(value As Double)
            _PosY = value
        End Set
    End Property
    Dim _PosY As Double = 0
    Public ReadOnly Property PosXmm As Double
        Get
            ' Computed on each read. PosYmm, Widthmm and Heightmm divide their values by the same
            ' 304.5 factor.
            Return PosX / 304.5
        End Get
    End Property
    Public ReadOnly Property PosYmm As Double
        Get
            Return PosY / 304.5
        End Get
    End Property

    ''' <summary>Is the cell part of a merge range but not the first cell?</summary>
    Public Property MergedEmpty As Boolean = False

    ''' <summary>Is the cell part of a merge range and is the first cell?</summary>
    Public Property MergedMain As Boolean = False

    ''' <summary>Cell Width in Revit s.f.</summary>
    Public ReadOnly Property Widthmm As Double
        Get
            Return Me.Width / 304.5
        End Get
    End Property
    Public ReadOnly Property Heightmm As Double
        Get
            Return Me.Height / 304.5
        End Get
    End Property
    Public Property Width As Double
        Get
            Return _Width
        End Get
        Set(value As Double)
            _Width = value
        End Set
    End Property
    Dim _Width As Double
    Public Property Height As Double
        Get
            Return _Height
        End Get
        Set(value As Double)
            _Height = value
        End Set
    End Property
    Dim _Height As Double

    Public Property FontID As UInt32 = 0
    Public Property CellReference As String = ""
    Public ReadOnly Property Font As String
        Get
            ' Reading Font also copies height, colour, name, bold, underline and italic from the
            ' first list entry whose Index equals FontID. Those properties are only filled after
            ' Font has been read.
            For Each st As myCellFont In drawExcel.ssFontList
                If st.Index = FontID Then
                    FontHeight = st.Height
                    FontColor = st.Color
                    Fontname = st.Name
                    Bold = st.Bold
                    Underline = st.Underline
                    Italicise = st.Italic
                    Return st.Name
                End If
            Next

            ' When no entry matches, the font properties keep whatever values they had before.
            Return Nothing
        End Get
    End Property
    Public Property FontHeight As Double
        Get
            Return _FontHeight
        End Get
        Set(value As Double)
            _FontHeight = value
        End Set
    End Property
    Dim _FontHeight As Double
    Public Property FontColor As Int32()
        Get
            Return _FontColor
        End Get
        Set(value As Int32())
            _FontColor = value
        End Set
    End Property
    Dim _FontColor As Int32()
    Public Property Fontname As String
        Get
            Return _Fontname
        End Get
        Set(value As String)
            _Fontname = value
        End Set
    End Property
    Dim _Fontname As String

    Public Property FillID As UInt32 = 0
    Public ReadOnly Property Fill As Integer()
        Get
            ' Returns the ForeColor, or else the BackColor, of the first entry with a matching
            ' Index that has either one. An entry with neither is skipped, and the search moves on
            ' to any later entry with the same Index.
            For Each f As myCellFill In drawExcel.ssFillList
                If f.Index = Me.FillID Then
                    If Not f.ForeColor Is Nothing Then
                        Return f.ForeColor
                    ElseIf Not f.BackColor Is Nothing Then
                        Return f.BackColor
                    End If

                End If

            Next

            ' Nothing means no matching entry with a colour, not a white or empty fill.
            Return Nothing
        End Get
    End Property

    Public Property Bold As Boolean
        Get
            Return _Bold
        End Get
        Set(value As Boolean)
            _Bold = value
        End Set
    End Property
    Dim _Bold As Boolean
    Public Property Underline As Boolean
        Get
            Return _Underline
        End Get
        Set(value As Boolean)
            _Underline = value
        End Set
    End Property
    Dim _Underline As Boolean
    Public Property Italicise As Boolean
        Get
            Return _Italicise
        End Get
        Set(value As Boolean)
            _Italicise = value
        End Set
    End Property
    Dim _Italicise As Boolean
    Public Property Row As Integer
        Get
            Return _Row
        End Get
        Set(value As Integer)
            _Row = value
        End Set
    End Property
    Dim _Row As Integer
    Public Property Column As Integer
        Get
            Return _Column
        End Get
        Set(value As Integer)
            _Column = value
        End Set
    End Property
    Dim _Column As Integer
    Public Property Value As String
        Get
            Return _Value
        End Get
        Set(value As String)
            _Value = value
        End Set
    End Property
    Dim _Value As String
    Public ReadOnly Property isNumber As Boolean
        Get
            ' Re-evaluated from Value on each read; the test itself belongs to Utils.IsANumber.
            Return Utils.IsANumber(Value)
        End Get
    End Property
    Public Property Alignment As String
        Get
            Return _Alignment
        End Get
        Set(value As String)
            _Alignment = value
        End Set
    End Property
    Dim _Alignment As String
    Public Property Vertical As String
        Get
            Return _Vertical
        End Get
        Set(value As String)
            _Vertical = value
        End Set
    End Property
    Dim _Vertical As String
    Public Property Horizontal As String
        Get
            Return _Horizontal
        End Get
        Set(value As String)
            _Horizontal = value
        End Set
    End Property
    Dim _Horizontal As String
End Class
