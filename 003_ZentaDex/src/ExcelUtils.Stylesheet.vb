Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Spreadsheet

Partial Public Class ExcelUtils

    ''' <summary>
    ''' The plain styles a new workbook starts with: one font, the two fills a workbook must hold
    ''' (none and gray125), one empty border and one cell format (id 0) for the Normal style. The
    ''' style helpers add their fills and formats after these.
    ''' </summary>
    Public Shared Function exampleCreateStylesheetNew() As Stylesheet
        Dim fonts As New Fonts(New Font(New FontSize() With {.Val = 11}, New FontName() With {.Val = "Calibri"})) With {.Count = 1}
        Dim fills As New Fills(New Fill(New PatternFill() With {.PatternType = PatternValues.None}),
                               New Fill(New PatternFill() With {.PatternType = PatternValues.Gray125})) With {.Count = 2}
        Dim borders As New Borders(New Border(New LeftBorder(), New RightBorder(), New TopBorder(), New BottomBorder(), New DiagonalBorder())) With {.Count = 1}
        Dim styleFormats As New CellStyleFormats(New CellFormat() With {.NumberFormatId = 0, .FontId = 0, .FillId = 0, .BorderId = 0}) With {.Count = 1}
        Dim cellFormats As New CellFormats(New CellFormat() With {.NumberFormatId = 0, .FontId = 0, .FillId = 0, .BorderId = 0, .FormatId = 0}) With {.Count = 1}
        Dim cellStyles As New CellStyles(New CellStyle() With {.Name = "Normal", .FormatId = 0, .BuiltinId = 0}) With {.Count = 1}
        Return New Stylesheet(fonts, fills, borders, styleFormats, cellFormats, cellStyles)
    End Function

End Class
