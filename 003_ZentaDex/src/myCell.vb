' Two data holders describe an Excel cell's fill and font for use with Revit's FilledRegionType
' and TextNoteType. myCellFill turns fore and back patterns plus RGB integer triples into names
' prefixed "XL-" and into Revit Color values. myCellFont keeps font settings, converts point
' height to millimetres and asks drawExcel.buildTextname for a text type name. Callers set the
' pattern and colour properties; every derived name is rebuilt on each read, and the Revit type
' properties hold whatever a caller assigns.
Imports Excel_ = Microsoft.Office.Interop.Excel
Imports Autodesk.Revit.DB
Imports System.ComponentModel

Public Class myCellFill
    Public ReadOnly Property CombinedName As String
        Get
            ' A null front becomes empty. The back's "XL-" turns into "+", so front
            ' "XL-Solid-255-0-0" with back "XL-Solid-0-0-255" gives
            ' "XL-Solid-255-0-0+Solid-0-0-255". With both sides null the result is "".
            Dim front As String = FrontName
            If front Is Nothing Then
                front = ""
            End If
            Dim back As String = BackName
            If String.IsNullOrWhiteSpace(back) = False Then
                back = back.Replace("XL-", "+")
            End If
            Return front & back
        End Get
    End Property
    Public ReadOnly Property FrontName As String
        Get
            If ForeColor Is Nothing AndAlso ForePattern Is Nothing Then
                Return Nothing
            End If
            Dim str As String = ""
            ' A blank pattern or "none" yields "Solid-" only when a fore colour exists. Pattern
            ' "none" with no colour leaves str empty and returns Nothing. A pattern with no colour
            ' leaves a trailing hyphen, which goes to ExtensionsModule.trimEnd.
            If String.IsNullOrWhiteSpace(ForePattern) = False AndAlso ForePattern <> "none" Then
                str = ForePattern & "-"
            ElseIf ForeColor IsNot Nothing Then
                str = "Solid-"
            End If
            If ForeColor IsNot Nothing Then
                str = str & ForeColor(0) & "-" & ForeColor(1) & "-" & ForeColor(2)
            End If
            If String.IsNullOrWhiteSpace(str) = False Then
                Return "XL-" & ExtensionsModule.trimEnd(str, "-")
            End If
            Return Nothing
        End Get
    End Property
    ''' <summary>
    ''' Same steps as FrontName but without the RGB part, so every colour of one pattern shares this
    ''' root name.
    ''' </summary>
    Public ReadOnly Property FrontRootName As String
        Get
            If ForeColor Is Nothing AndAlso ForePattern Is Nothing Then
                Return Nothing
            End If
            Dim str As String = ""
            If String.IsNullOrWhiteSpace(ForePattern) = False AndAlso ForePattern <> "none" Then
                str = ForePattern & "-"
            ElseIf ForeColor IsNot Nothing Then
                str = "Solid-"
            End If
            If String.IsNullOrWhiteSpace(str) = False Then
                Return "XL-" & ExtensionsModule.trimEnd(str, "-")
            End If
            Return Nothing
        End Get
    End Property
    ''' <summary>
    ''' Mirrors FrontName for the background pattern and colour.
    ''' </summary>
    Public ReadOnly Property BackName As String
        Get
            If BackColor Is Nothing AndAlso BackPattern Is Nothing Then
                Return Nothing
            End If
            Dim str As String = ""
            If String.IsNullOrWhiteSpace(BackPattern) = False AndAlso BackPattern <> "none" Then
                str = BackPattern & "-"
            ElseIf BackColor IsNot Nothing Then
                str = "Solid-"
            End If
            If BackColor IsNot Nothing Then
                str = str & BackColor(0) & "-" & BackColor(1) & "-" & BackColor(2)
            End If
            If String.IsNullOrWhiteSpace(str) = False Then
                Return "XL-" & ExtensionsModule.trimEnd(str, "-")
            End If
            Return Nothing
        End Get
    End Property
    ''' <summary>
    ''' Mirrors FrontRootName for the background.
    ''' </summary>
    Public ReadOnly Property BackRootName As String
        Get
            If BackColor Is Nothing AndAlso BackPattern Is Nothing Then
                Return Nothing
            End If
            Dim str As String = ""
            If String.IsNullOrWhiteSpace(BackPattern) = False AndAlso BackPattern <> "none" Then
                str = BackPattern & "-"
            ElseIf BackColor IsNot Nothing Then
                str = "Solid-"
            End If
            If String.IsNullOrWhiteSpace(str) = False Then
                Return "XL-" & ExtensionsModule.trimEnd(str, "-")
            End If
            Return Nothing
        End Get
    End Property

    Public Property ForePattern As String

    Public Property BackPattern As String

    Public Property FilledRegionType As FilledRegionType = Nothing

    Public Property FilledRegionTypeBack As FilledRegionType = Nothing

    Public Property Index As Integer
    ''' <summary>
    ''' A new black Color is built on each read. ForeColorCol falls back to it when a pattern is set
    ''' but no fore colour is.
    ''' </summary>
    Public ReadOnly Property DefaultColour As Color
        Get
            Return New Color(0, 0, 0)
        End Get
    End Property
    ''' <summary>
    ''' Indexes 0, 1 and 2 are read as red, green and blue without any length check. CByte throws
    ''' OverflowException for values outside 0 to 255.
    ''' </summary>
    Public Property BackColor As Integer()
    Public Property ForeColor As Integer()
    Public ReadOnly Property BackColorCol As Color
        Get
            ' Unlike ForeColorCol, there is no default colour here, so a missing back colour gives
            ' Nothing even when BackPattern is set.
            If BackColor IsNot Nothing Then Return New Color(CByte(BackColor(0)), CByte(BackColor(1)), CByte(BackColor(2))) Else Return Nothing
        End Get
    End Property

    Public ReadOnly Property ForeColorCol As Color
        Get
            ' An explicit colour wins. Otherwise a non-blank pattern, even "none", gets
            ' DefaultColour.
            If ForeColor IsNot Nothing Then Return New Color(CByte(ForeColor(0)), CByte(ForeColor(1)), CByte(ForeColor(2)))
            If String.IsNullOrWhiteSpace(ForePattern) = False Then Return Me.DefaultColour
            Return Nothing
        End Get


    End Property


End Class
Public Class myCellFont
    'https://docs.microsoft.com/en-us/office/vba/api/excel.xlbuiltinstyle
    Public Property Name As String
    Public Property Height As Double

    Public ReadOnly Property HeightMM() As String
        Get
            ' Points divided by 72 give inches, and times 25.4 give millimetres, then a 0.65 scale
            ' is applied. Height 11 gives 3.88 mm, then 2.52, formatted "2.5 mm" in the current
            ' culture.
            Dim a1 As Double = Me.Height / 72 * 25.4 * 0.65
            Return String.Format("{0:N1}", a1) & " mm"
        End Get
    End Property
    Public ReadOnly Property isBlack As Boolean
        Get
            ' And, not AndAlso, so all three channels are read. A null Color throws.
            Return Me.Red = 0 And Me.Green = 0 And Me.Blue = 0
        End Get
    End Property
    Public Property Color As Integer()

    ''' <summary>
    ''' Red, Green and Blue index Color directly, so they need an array of at least three entries.
    ''' </summary>
    Public ReadOnly Property Red As Integer
        Get
            Return Me.Color(0)
        End Get
    End Property
    Public ReadOnly Property Green As Integer
        Get
            Return Me.Color(1)
        End Get
    End Property
    Public ReadOnly Property Blue As Integer
        Get
            Return Me.Color(2)
        End Get
    End Property
    Public Property Index As Integer

    Public Property Bold As Boolean = False
    Public Property Italic As Boolean = False
    Public Property Underline As Boolean = False
    Public ReadOnly Property TextNoteTypeName() As String
        Get
            ' Rebuilt on every read with the same "XL-" prefix the fill names use.
            Return drawExcel.buildTextname(Me, "XL-")
        End Get
    End Property
    ''' <summary>
    ''' Nothing here sets this; it holds the Revit type a caller assigns.
    ''' </summary>
    Public Property TextNoteType As TextNoteType


End Class
